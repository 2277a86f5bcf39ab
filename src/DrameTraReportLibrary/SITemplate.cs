using System.Runtime.Serialization;

namespace DrameTra.ReportLibrary
{
    /// <summary>
    /// A template of the library, as the template store lists it.
    /// </summary>
    [DataContract]
    public class SITemplate : ISITemplate
    {
        [DataMember]
        public int id { get; set; }

        [DataMember]
        public string Name { get; set; }

        [DataMember]
        public string Description { get; set; }
    }
}
