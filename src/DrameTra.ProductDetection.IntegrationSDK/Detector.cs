using System;
using DrameTra.ProductDetection;

namespace DrameTra.ProductDetection.IntegrationSDK
{
    /// <summary>
    /// Handles Product Detection for the Integration SDK
    /// </summary>
    public class Detector : ISIDetect
    {
        /// <summary>
        /// Product code returned through the ISIDetect interface
        /// </summary>
        const string PRODUCT_CODE_SI_INTEGRATION_SDK = "SISDK76";

        /// <summary>
        /// Allways true
        /// </summary>
        public bool Detected
        {
            // Reported as present without RunDetection doing any work, so detection order does not
            // matter.
            get { return true; }
        }

        /// <summary>
        /// Product id that has been inserted manually
        /// </summary>
        public int ProductId
        {
            get { return 1; }
        }

        /// <summary>
        /// The Main name of the product.
        /// </summary>
        public string ProductName
        {
            get { return "DrameTra SDK"; }
        }

        /// <summary>
        /// Folder of the sample metadata repository
        /// </summary>
        public string RepositoryFolder
        {
            get {
                // The path is under the current user's local application data. The trailing
                // backslash lets file names be appended directly.
                return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) + "\\Evdavia (Pty) Ltd\\Integration SDK\\SampleBIMetadata\\";
            }
        }        

        /// <summary>
        /// Not relavant here
        /// </summary>
        public bool RequiresManualRepositoryIdentification
        {
            // Stays false because SetRepositoryManually throws, so a host must not offer a manual
            // folder choice.
            get { return false; }
        }

        /// <summary>
        /// Not relavant here
        /// </summary>
        public void RunDetection()
        {
            //Not relavant here
        }

        /// <summary>
        /// Not supported here
        /// </summary>
        /// <param name="Folder"></param>
        public void SetRepositoryManually(string Folder)
        {
            // Always throws; hosts should check RequiresManualRepositoryIdentification, which is
            // false, before calling this.
            throw new NotSupportedException();
        }

        /// <summary>
        /// Implements and interface value outliend in the ISIDetect interface
        /// </summary>
        public string Code
        {
            get
            {
                // Read from the constant so the code has a single source.
                return PRODUCT_CODE_SI_INTEGRATION_SDK;
            }
        }
    }
}
