using Sage.Sage50US2019.Discovery;

namespace DrameTra.ProductDetection.Sage50US
{
    /// <summary>
    /// Sage 50 US of any supported release: detected when a Peachtree ini is installed; its
    /// repository folder is named by hand.
    /// </summary>
    public class Detector : ISIDetect
    {
        private const string PRODUCT_CODE_SI_SAGE50US = "SG50US";
        private string _reposFolder = "";

        public string ProductName
        {
            get { return "Sage 50 US Accounting"; }
        }

        public bool Detected
        {
            get { return new Discovery().IsBackOfficeInstalled(); }
        }

        public string RepositoryFolder
        {
            get { return _reposFolder; }
        }

        public int ProductId
        {
            get { return 1; }
        }

        public bool RequiresManualRepositoryIdentification
        {
            get { return true; }
        }

        public void RunDetection()
        {
        }

        public void SetRepositoryManually(string Folder)
        {
            _reposFolder = Folder;
        }

        public string Code
        {
            get { return PRODUCT_CODE_SI_SAGE50US; }
        }
    }
}
