/*
 * Reports an ElsaRex Partner V17 install as found only when PastelBICSettings says Pastel is
 * installed and its repository path names an existing directory. Reading RepositoryFolder does the
 * lookup and sets the Detected flag as a side effect. RunDetection just performs that read. The
 * repository can't be set by hand.
 */
using System;
using System.IO;

namespace DrameTra.ProductDetection.SyroRia
{
    public class Detector : DrameTra.ProductDetection.ISIDetect
    {
        private const string PRODUCT_CODE_SI_ELSAREX_PRT_V17 = "PASPRTV17";
        /// <summary>
        /// Becomes true once RepositoryFolder finds an existing directory; nothing here sets it
        /// back to false, so a later failed lookup leaves it true.
        /// </summary>
        private bool _detected = false;

        public bool Detected
        {
            get { return _detected; }
        }

        public int ProductId
        {
            get
            {
                return 1;
            }
        }
        public string ProductName
        {
            get
            {
                return "ElsaRex Partner V17";
            }
        }

        public string RepositoryFolder
        {
            get
            {
                // IsPastelInstalled returns false when reading the settings throws, so a failed
                // COM read gives null here rather than an exception.
                if (ElsaRex.BIC.Bridge.PastelBICSettings.IsPastelInstalled == true)
                {
                    string path = ElsaRex.BIC.Bridge.PastelBICSettings.Repository;
                    if (path != null && path.Length > 0)
                    {
                        if (Directory.Exists(path) == true)
                        {
                            _detected = true;
                            return path;
                        }
                        else
                            return null;
                    }
                    else
                        return null;

                }
                else
                    return null;
            }
        }

        public bool RequiresManualRepositoryIdentification
        {
            get { return false; }
        }

        public void RunDetection()
        {
            // The read matters only for setting _detected; the returned path is discarded.
            string folder = this.RepositoryFolder;
        }

        public void SetRepositoryManually(string Folder)
        {
            // Manual selection is not offered, matching RequiresManualRepositoryIdentification
            // returning false.
            throw new NotSupportedException();
        }

        public string Code
        {
            get { return PRODUCT_CODE_SI_ELSAREX_PRT_V17; }
        }
    }
}
