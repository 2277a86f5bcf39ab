/*
 * Reports whether a Sage 100 Contractor repository folder is present and which regional edition
 * applies. RunDetection only reads RepositoryFolder, whose getter sets the detected flag as a side
 * effect. ProductName and Code each read the registry location again on every call.
 */
using System;

namespace DrameTra.ProductDetection.RalviZo
{
    public class Detector : ISIDetect
    {
        private const string PRODUCT_CODE_SI_SAGE_100_CONTRACTOR_US = "S100CONUS";
        private const string PRODUCT_CODE_SI_SAGE_100_CONTRACTOR_CND = "S100CONCND";

        public bool Detected
        {
            get
            {
                return _detected;
            }
        }

        /// <summary>
        /// Starts false and is set only by the RepositoryFolder getter. Nothing resets it, so once
        /// true it stays true for this instance.
        /// </summary>
        private bool _detected = false;

        public int ProductId
        {
            get { return 1; }
        }

        public string ProductName
        {
            get
            {
                var selectedLocation = RegistryHelper.GetSelectedLocation();
                if (selectedLocation == "CDN")
                    return "Sage 100 Contractor 2014 - Canadian Edition";
                return "Sage 100 Contractor 2014 - U.S. Edition";
            }
        }

        public string RepositoryFolder
        {
            get
            {
                var detect = new Detect100Contractor();
                // RepositoryPath repeats this existence check before returning the path, so the
                // folder is resolved twice per read.
                if (detect.RepositoryExists())
                {
                    _detected = true;
                    return detect.RepositoryPath();
                }
                return null;
            }
        }

        public bool RequiresManualRepositoryIdentification
        {
            get { return false; }
        }

        public void RunDetection()
        {
            // The value is discarded; the read exists only so the getter sets Detected.
            var folder = RepositoryFolder;
        }

        public void SetRepositoryManually(string Folder)
        {
            throw new NotSupportedException();
        }

        public string Code
        {
            get
            {
                var selectedLocation = RegistryHelper.GetSelectedLocation();
                // Only "CDN" selects the Canadian code; any other location falls through to the
                // U.S. code.
                if (selectedLocation == "CDN")
                    return PRODUCT_CODE_SI_SAGE_100_CONTRACTOR_CND;
                return PRODUCT_CODE_SI_SAGE_100_CONTRACTOR_US;
            }           
        }
    }
}
