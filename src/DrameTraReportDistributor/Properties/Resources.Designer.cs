namespace DrameTra.ReportDistributor.Properties
{
    /// <summary>
    /// The program's images.
    /// </summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("DrameTra.ReportDistributor.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        internal static global::System.Drawing.Bitmap application_view_detail_icon => (global::System.Drawing.Bitmap)ResourceManager.GetObject("application_view_detail_icon");

        internal static global::System.Drawing.Bitmap application_view_icons_icon => (global::System.Drawing.Bitmap)ResourceManager.GetObject("application_view_icons_icon");
    }
}
