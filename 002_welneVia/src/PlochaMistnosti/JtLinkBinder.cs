using System;
using System.Runtime.Serialization;

namespace PlochaMistnosti
{
    /// <summary>
    /// Binds a serialized type by joining its type and assembly names, so the type must be loadable
    /// from the current domain.
    /// </summary>
    public sealed class JtLinkBinder : SerializationBinder
    {
        /// <summary>
        /// When overridden in a derived class, controls the binding of a serialized object to a type.
        /// </summary>
        /// <returns>
        /// The type of the object the formatter creates a new instance of.
        /// </returns>
        /// <param name="assemblyName">Specifies the <see cref="T:System.Reflection.Assembly"/> name of the serialized object.</param><param name="typeName">Specifies the <see cref="T:System.Type"/> name of the serialized object.</param><exception cref="T:System.Security.Permissions.SecurityPermission">The immediate caller does not have infrastructure permission. </exception><PermissionSet><IPermission class="System.Security.Permissions.SecurityPermission, mscorlib, Version=2.0.0.0, Culture=neutral, PublicKeyToken=b77a5c561934e089" version="1" Flags="SerializationFormatter"/></PermissionSet>
        public override Type BindToType(string assemblyName, string typeName)
        {
            Type typeToDeserialize = null;

            // Get the type using the typeName and assemblyName
            typeToDeserialize = Type.GetType(String.Format("{0}, {1}", typeName, assemblyName));

            return typeToDeserialize;
        }
    }
}
