/*
 * Serves bitmaps from the assembly's embedded resources through a single ResourceManager.
 */
namespace WelneVia.Properties
{
    /// <summary>The add-in's pictures, from Properties/Resources.resx.</summary>
    internal class Resources
    {
        static System.Resources.ResourceManager resourceMan;

        internal static System.Resources.ResourceManager ResourceManager
        {
            get
            {
                // Built on first access and reused after that.
                if (resourceMan == null)
                    resourceMan = new System.Resources.ResourceManager("WelneVia.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static System.Drawing.Bitmap excel16
        {
            // GetObject gives null for an unknown name, so the cast then gives null too.
            get { return (System.Drawing.Bitmap)ResourceManager.GetObject("excel16"); }
        }
    }
}
