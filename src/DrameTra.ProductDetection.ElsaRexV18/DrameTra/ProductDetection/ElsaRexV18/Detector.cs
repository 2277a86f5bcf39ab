/*
 * Reports the product as found when the static settings read without error and give a non-empty
 * repository path that exists as a directory. Reading RepositoryFolder is the detection itself,
 * and RunDetection only triggers that read.
 */
namespace DrameTra.ProductDetection.ElsaRexV18
{
    using ElsaRex.BIC.Bridge;
    using System;
    using System.IO;
    using DrameTra.ProductDetection;

    public class Detector : ISIDetect
    {
        private const string PRODUCT_CODE_SI_ELSAREX_PRT_V18 = "PASPRTV18";
        /// <summary>
        /// Only ever set to true, by a successful RepositoryFolder read, and never reset, so a
        /// later failing read leaves it true.
        /// </summary>
        private bool _detected = false;

        public bool Detected { get { return _detected; } }
        public int ProductId { get { return 1; } }
        public string ProductName { get { return "ElsaRex Partner V18"; } }

        public string RepositoryFolder
        {
            get
            {
                // IsPastelInstalled is false when reading the settings throws; otherwise
                // Repository returns the value that read cached.
                if (PastelBICSettings.IsPastelInstalled)
                {
                    var RepositoryFolder = PastelBICSettings.Repository;

                    if(RepositoryFolder != null && RepositoryFolder.Length > 0)
                    {
                        if (System.IO.Directory.Exists(RepositoryFolder))
                        {
                            // Every null return leaves this flag as it was.
                            _detected = true;
                            return RepositoryFolder;
                        }
                        else
                        {
                            return null;
                        }
                    }
                    else
                    {
                        return null;
                    }
                }
                else
                {
                    return null;
                }
            }
        }

        public bool RequiresManualRepositoryIdentification { get { return false; } }

        public void RunDetection()
        {
            // Read only for its side effect of setting Detected; the path itself is discarded.
            var folder = this.RepositoryFolder;
        }

        public void SetRepositoryManually(string Folder)
        {
            throw new NotImplementedException();
        }

        public string Code { get { return PRODUCT_CODE_SI_ELSAREX_PRT_V18; } }
    }

}
