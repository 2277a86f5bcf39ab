namespace DrameTra.ProductDetection.SageX3
{
    /// <summary>
    /// Sage X3: the repository named in the config.ini of its own reporting folder, read as for Sage 500.
    /// </summary>
    public class Detector : Sage500.Detector, ISIDetect
    {
        private const string PRODUCT_CODE_SI_SAGEX3 = "SAGEX3";

        public new string ProductName
        {
            get { return "Sage X3"; }
        }

        public new string Code
        {
            get { return PRODUCT_CODE_SI_SAGEX3; }
        }

        protected override string ConfigFolder
        {
            get { return "\\Sage\\SageX3Intelligence"; }
        }
    }
}
