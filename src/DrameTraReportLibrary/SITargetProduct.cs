using System.Runtime.Serialization;

namespace DrameTra.ReportLibrary
{
    /// <summary>
    /// A product that templates are pushed to.
    /// </summary>
    [DataContract]
    public class SITargetProduct : ISITargetProduct
    {
        [DataMember]
        public int id { get; set; }

        [DataMember]
        public string ProductName { get; set; }

        [DataMember]
        public string Code { get; set; }
    }
}
