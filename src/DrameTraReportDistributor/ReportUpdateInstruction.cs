/*
 * Bundles one report's import file with the action to take and with the repository folder,
 * connection and template pack it goes to, all set at construction.
 */
using Evdavia.NET.Interfaces;

namespace DrameTra.ReportDistributor
{
    /// <summary>
    /// What to do with one report from the template store, and where it goes in the repository.
    /// </summary>
    public class ReportUpdateInstruction
    {
        public ReportUpdateInstruction(IImportFile ImportFile, eReportUpdateAction Action, string DestinationFolder,
            string DestinationConnection, string TemplatePackName, string TemplatePackDescription)
        {
            this.ImportFile = ImportFile;
            this.Action = Action;
            this.DestinationFolder = DestinationFolder;
            this.DestinationConnection = DestinationConnection;
            this.TemplatePackName = TemplatePackName;
            this.TemplatePackDescription = TemplatePackDescription;
        }

        public IImportFile ImportFile { get; }
        /// <summary>
        /// This is the only settable property here, so the chosen action can change after the
        /// instruction is built while everything else stays fixed.
        /// </summary>
        public eReportUpdateAction Action { get; set; }
        public string DestinationFolder { get; }
        public string DestinationConnection { get; }
        public string TemplatePackName { get; }
        public string TemplatePackDescription { get; }
    }
}
