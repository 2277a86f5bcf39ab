using Evdavia.NET.Interfaces;
namespace DrameTra.ReportDistributor
{
    /// <summary>
    /// Record for one report template file as received from the web service; each property is
    /// freely settable.
    /// </summary>
    public class ImportFileFromWebAPI : EvdaviaObject, IImportFile
    {
        /// <summary>
        /// The File argument is never read, so every property starts at its default until set.
        /// </summary>
        public ImportFileFromWebAPI(string File)
        {
        }

        /// <summary>
        /// Checksum
        /// </summary>
        public string Checksum
        {
            get; set;
        }

        /// <summary>
        /// Company
        /// </summary>
        public string Company
        {
            get; set;
        }

        /// <summary>
        /// CreationDate
        /// </summary>
        public string CreationDate
        {
            get; set;
        }

        /// <summary>
        /// ExportLibVersion
        /// </summary>
        public string ExportLibVersion
        {
            get; set;
        }

        /// <summary>
        /// FilePath
        /// </summary>
        public string FilePath
        {
            // FilePath is stored as given and is not checked against the disk.
            get; set;
        }

        /// <summary>
        /// OriginalConnection
        /// </summary>
        public string OriginalConnection
        {
            get; set;
        }

        /// <summary>
        /// OriginalConnectionType
        /// </summary>
        public string OriginalConnectionType
        {
            get; set;
        }

        /// <summary>
        /// ReportName
        /// </summary>
        public string ReportName
        {
            get; set;
        }

        /// <summary>
        /// ReportType
        /// </summary>
        public string ReportType
        {
            get; set;
        }

        /// <summary>
        /// Revision
        /// </summary>
        public long Revision
        {
            // Revision is a long, not a string like most fields, so it starts at zero.
            get; set;
        }

        /// <summary>
        /// Source Container
        /// </summary>
        public string SourceContainer
        {
            get; set;
        }

        /// <summary>
        /// System Type
        /// </summary>
        public string SystemType
        {
            get; set;
        }

        /// <summary>
        /// TargetConnection
        /// </summary>
        public string TargetConnection
        {
            get; set;
        }

        /// <summary>
        /// TargetFolder
        /// </summary>
        public string TargetFolder
        {
            get; set;
        }

        /// <summary>
        /// TemplateName
        /// </summary>
        public string TemplateName
        {
            get; set;
        }

        /// <summary>
        /// TemplateSize
        /// </summary>
        public long TemplateSize
        {
            // TemplateSize is also a long; zero is the default when it is never set.
            get; set;
        }

        /// <summary>
        /// TemplatePackName
        /// </summary>
        public string TemplatePackName
        {
            get; set;
        }

        /// <summary>
        /// TemplatePackDescription
        /// </summary>
        public string TemplatePackDescription
        {
            get; set;
        }
    }

}
