/*
 * Defines a settable contract for a named usage count, split by environment, month, year and
 * action type.
 */
namespace DrameTra.ReportLibrary
{
    public interface ISSIRCAggregateUsageStats
    {
        /// <summary>
        /// Count, Month and Year are strings, so numeric sums or ordering need parsing first.
        /// </summary>
        string Count { get; set; }
        string StatName { get; set; }
        string EnvironmentName { get; set; }
        string Month { get; set; }
        string Year { get; set; }
        string StatActionType { get; set; }
    }
}
