using System.Runtime.Serialization;

namespace DrameTra.ReportLibrary
{
    /// <summary>
    /// How often one template has been downloaded.
    /// </summary>
    [DataContract]
    public class SITemplateDownloadStat : ISITemplateDownloadStat
    {
        [DataMember]
        public int count { get; set; }

        [DataMember]
        public string name { get; set; }

        [DataMember]
        public int id { get; set; }
    }
}
