using System;

namespace DrameTra.ReportDistributor
{
    /// <summary>A report could not be downloaded; the message is the report's name.</summary>
    public class ReportDownloadException : Exception
    {
        public ReportDownloadException(string ReportName, Exception InnerException) : base(ReportName, InnerException) { }
    }

    /// <summary>A report could not be imported; the message is the report's name.</summary>
    public class ReportImportException : Exception
    {
        public ReportImportException(string ReportName, Exception InnerException) : base(ReportName, InnerException) { }
    }
}
