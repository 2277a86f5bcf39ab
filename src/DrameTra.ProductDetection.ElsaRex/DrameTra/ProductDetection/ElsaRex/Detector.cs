/*
 * Reports one fixed product (id 1, code PASPRTV14) as detected when PastelBICSettings says the
 * product is installed and gives a non-empty repository path that names an existing directory.
 * Reading RepositoryFolder is what performs the check and sets Detected, so RunDetection must run,
 * or the folder must be read, before Detected means anything.
 */
using ElsaRex.BIC.Bridge;
using System.IO;

namespace DrameTra.ProductDetection.ElsaRex
{
    public class Detector : ISIDetect
    {
        private const string PRODUCT_CODE_SI_ELSAREX_PRT_V14 = "PASPRTV14";
        /// <summary>
        /// Starts false and is set to true only by the RepositoryFolder getter; nothing in this
        /// class sets it back to false.
        /// </summary>
        private bool _detected=false;

        #region ISIMetadataRepositoryIdentifier Members

        public bool Detected
        {
            get
            {
                return _detected;
            }
        }

        public int ProductId
        {
            get { return 1; }
        }

        public string ProductName
        {
            get { return "ElsaRex"; }
        }

        public string RepositoryFolder
        {
            get
            {
                // Each of the three failed checks returns null and leaves _detected unchanged.
                if (PastelBICSettings.IsPastelInstalled)
                {
                    string RepositoryFolder = PastelBICSettings.Repository;
        
                    if (RepositoryFolder != null && RepositoryFolder.Length > 0)
                    {
                        if (Directory.Exists(RepositoryFolder))
                        {
                            _detected = true;
                            return RepositoryFolder;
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
            // The value is discarded; the read is made for its side effect of setting _detected.
            string tmpRepo = RepositoryFolder;
        }

        public void SetRepositoryManually(string Folder)
        {
            throw new System.NotSupportedException();
        }

        #endregion

        #region ISIMetadata Members

        public string Code
        {
            get
            {
                return PRODUCT_CODE_SI_ELSAREX_PRT_V14;
            }
        }

        #endregion
    }
}
