/*
 * Decides whether the product is present by opening a current-user registry key, and lets callers
 * supply the repository folder themselves. Once either that check or SetRepositoryManually sets
 * detection to true, it stays true. RepositoryFolder is empty until SetRepositoryManually is
 * called.
 */
namespace DrameTra.ProductDetection.PrisaZo
{
    public class Detector : ISIDetect
    {
        

        public bool Detected
        {
            get
            {
                // Reads the registry on every get until the product is detected; the flag that
                // SetRepositoryManually sets is kept.
                _detected = _detected || IsPrisaZoSoftwareInstalled();
                return _detected;
            }
        }

        public int ProductId
        {
            get { return 1; }
        }

        public string ProductName
        {
            get { return "PrisaZo"; }
        }

        public string RepositoryFolder
        {
            get
            {
                return _reposFolder;
            }
        }

        /// <summary>
        /// Always true, since nothing here finds the repository; callers must pass it through
        /// SetRepositoryManually.
        /// </summary>
        public bool RequiresManualRepositoryIdentification
        {
            get { return true; }
        }

        /// <summary>
        /// Does nothing; detection happens lazily inside the Detected getter.
        /// </summary>
        public void RunDetection()
        {
            
        }      

        public void SetRepositoryManually(string Folder)
        {
            _reposFolder = Folder;
            // Makes Detected return true even when the registry key is absent.
            _detected = true;
        }
        private const string PRODUCT_CODE_SI_PRISAZO = "PASEVO";

        public string Code
        {
            get
            {
                return PRODUCT_CODE_SI_PRISAZO;
            }
        }
        /// <summary>
        /// Only checks that the key opens; no value inside it is read.
        /// </summary>
        public bool IsPrisaZoSoftwareInstalled()
        {
            using (Microsoft.Win32.RegistryKey regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\\Softline\\Evolution", true))
            {
                if (regKey == null)
                    return false;

                return true;
            }
        }

        private bool _detected = false;
        private string _reposFolder = "";
    }
}
