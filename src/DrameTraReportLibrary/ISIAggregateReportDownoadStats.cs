/*
 * Defines a settable contract pairing a download count with a product name and template name.
 */
namespace DrameTra.ReportLibrary
{
    public interface ISIAggregateReportDownoadStats
    {
        int DownloadCount { get; set; }
        string ProductName { get; set; }
        string TemplateName { get; set; }
    }
}
