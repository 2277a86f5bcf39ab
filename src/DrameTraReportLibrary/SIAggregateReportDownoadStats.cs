using System.Runtime.Serialization;

namespace DrameTra.ReportLibrary
{
    /// <summary>
    /// Download total of one template for one product.
    /// </summary>
    [DataContract]
    public class SIAggregateReportDownoadStats : ISIAggregateReportDownoadStats
    {
        [DataMember]
        public int DownloadCount { get; set; }

        [DataMember]
        public string ProductName { get; set; }

        [DataMember]
        public string TemplateName { get; set; }
    }
}
