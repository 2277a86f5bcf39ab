using System.Linq;
using Sage.Sage50US2019.Discovery;

namespace DrameTra.ProductDetection.Sage50US2017
{
    /// <summary>
    /// Sage 50 US 2017: the repository below the data path of the Peachtree ini whose release year
    /// is 2017.
    /// </summary>
    public class Detector : Sage50US2019.Detector, ISIDetect
    {
        private const string PRODUCT_CODE_SI_SAGE50US_2017 = "SG50US2017";

        public new string ProductName
        {
            get { return "Sage 50 US 2017"; }
        }

        public new string Code { get { return PRODUCT_CODE_SI_SAGE50US_2017; } }

        protected override PeachtreeIniInfo SelectPeachtreeIni(DetectSage50 detect)
        {
            return detect.PeachtreeIniInfoList.FirstOrDefault(ini => ini.ReleaseYear == "2017");
        }
    }
}
