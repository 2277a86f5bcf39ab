namespace DrameTra.ProductDetection.ElsaRexV19
{
    /// <summary>
    /// ElsaRex Partner V19: found through the same BIC server settings as V18.
    /// </summary>
    public class Detector : ElsaRexV18.Detector, ISIDetect
    {
        private const string PRODUCT_CODE_SI_ELSAREX_PRT_V19 = "PASPRTV19";

        public new string ProductName { get { return "ElsaRex Partner V19"; } }

        public new string Code { get { return PRODUCT_CODE_SI_ELSAREX_PRT_V19; } }
    }
}
