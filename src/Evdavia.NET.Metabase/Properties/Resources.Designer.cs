namespace Evdavia.NET.Metabase.Properties
{
    /// <summary>
    /// The part's resources: the update scripts.
    /// </summary>
    internal class Resources
    {
        private static global::System.Resources.ResourceManager resourceMan;

        internal static global::System.Resources.ResourceManager ResourceManager
        {
            get
            {
                if (resourceMan == null)
                    resourceMan = new global::System.Resources.ResourceManager("Evdavia.NET.Metabase.Properties.Resources", typeof(Resources).Assembly);
                return resourceMan;
            }
        }

        /// <summary>The script of metabase update 6.9.2.</summary>
        internal static string MB_6_9_2 => ResourceManager.GetString("MB_6_9_2");
    }
}
