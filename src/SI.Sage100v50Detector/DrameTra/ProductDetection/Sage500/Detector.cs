using System;
using System.IO;

namespace DrameTra.ProductDetection.Sage500
{
    /// <summary>
    /// Sage 500: the repository named in the config.ini of its reporting folder, read as for Sage 100.
    /// </summary>
    public class Detector : SI.Sage100v50Detector.Detector, ISIDetect
    {
        private const string PRODUCT_CODE_SI_SAGE500 = "SAGE500";

        public new string ProductName
        {
            get { return "Sage 500"; }
        }

        public new string Code
        {
            get { return PRODUCT_CODE_SI_SAGE500; }
        }

        /// <summary>
        /// The reporting folder below the common application data that holds config.ini.
        /// </summary>
        protected virtual string ConfigFolder
        {
            get { return "\\Sage Software\\Sage500Intelligence"; }
        }

        public new void RunDetection()
        {
            string configFile = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) + ConfigFolder + "\\config.ini";
            if (File.Exists(configFile))
            {
                GetRepositoryPathFromConfigINI(configFile);
            }
        }
    }
}
