namespace VelsaVan.Properties
{
    /// <summary>
    /// Typed access to Resources.resx.
    /// </summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("VelsaVan.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static global::System.Drawing.Bitmap tick
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("tick"); }
        }

        internal static global::System.Drawing.Bitmap exclamation
        {
            get { return (global::System.Drawing.Bitmap)ResourceManager.GetObject("exclamation"); }
        }
    }
}
