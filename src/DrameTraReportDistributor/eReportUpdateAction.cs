/*
 * Defines three int-backed choices for handling a report update.
 */
namespace DrameTra.ReportDistributor
{
	public enum eReportUpdateAction : int
    {
        /// <summary>
        /// The following members implicitly take 1 and 2.
        /// </summary>
        eImportNew = 0,
        eImportNewAndDeleteOld,
        eNoActionRequired
    }
}
