using System;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;

namespace WelneVia
{
    /// <summary>Turns a serializable object into one line of text and back (binary serialization in Base64).</summary>
    public static class Code
    {
        public static string Encode64(object obj)
        {
            using (var stream = new MemoryStream())
            {
                new BinaryFormatter().Serialize(stream, obj);
                return Convert.ToBase64String(stream.ToArray());
            }
        }

        public static object Decode64(string text)
        {
            using (var stream = new MemoryStream(Convert.FromBase64String(text)))
                return new BinaryFormatter().Deserialize(stream);
        }
    }
}
