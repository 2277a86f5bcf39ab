/*
 * Data contract for one usage count. Every member, the count, month and year included, is a
 * string, so callers must parse them before any arithmetic or ordering.
 */
using System.Runtime.Serialization;

namespace DrameTra.ReportLibrary
{
    /// <summary>
    /// Count of one logged SIRC action per deployment and month.
    /// </summary>
    [DataContract]
    public class SIRCAggregateUsageStats : ISSIRCAggregateUsageStats
    {
        [DataMember]
        public string Count { get; set; }

        [DataMember]
        public string StatName { get; set; }

        [DataMember]
        public string EnvironmentName { get; set; }

        [DataMember]
        public string Month { get; set; }

        [DataMember]
        public string Year { get; set; }

        [DataMember]
        public string StatActionType { get; set; }
    }
}
