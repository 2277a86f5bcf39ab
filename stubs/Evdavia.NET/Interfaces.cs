// Stand-in for the BI host (Evdavia.NET): the interfaces and collections that the project's parts use.
using System.Collections.ObjectModel;
using System.Drawing;

namespace Evdavia.NET.Types
{
    public enum eConnectionTypes
    {
        SQL
    }
}

namespace Evdavia.NET.Interfaces
{
    public enum ContinuationAction
    {
        Ok,
        Cancel
    }

    public interface ILicensor
    {
        long TrialMechanismDays { get; }
        bool AdministratorToolLicensed { get; }
        string IntegrationKey { get; }
        long ReportManagerLicenses { get; }
        string RegisteredCompanyName { get; }
        string IntegrationPartner { get; }
        bool AutomaticallyMigrateWorkstationLicenses { get; }
    }

    public interface IRepository
    {
        string Path { get; }
        string MetaDataCAB { get; }
        string TemplatesCAB { get; }
    }

    public interface IWhiteLabelling
    {
        string ProductName { get; }
        string WebSiteHomeURL { get; }
        Image AdminToolIcon { get; }
        Image ReportManagerIcon { get; }
        Image OLAPIcon { get; }
        Image ViewerIcon { get; }
        Image AppIcon { get; }
        Image LicenseManagerIcon { get; }
        Image SecurityManagerIcon { get; }
        string AdministratorAlias { get; }
        string OLAPManagerAlias { get; }
        string IntegratedProductName { get; }
        string IntegratedProductVersion { get; }
        Image SplashScreenImage { get; }
        bool UseResourceOverriders { get; }
        ResourceOverrideCollection ErrorMessagesResourceOverriders { get; }
        string PostRunEventOptionalOnReportsAlias { get; }
    }

    public interface IFeatureSupport
    {
        bool ETL { get; }
        bool Tenanting { get; }
        bool ShowProgressScreenOnReportStartUp { get; }
        bool ChangeRepositoryLocation { get; }
        bool DeskTopViewer { get; }
        bool DirectQuery { get; }
        bool ExportingReports { get; }
        bool ImportingReports { get; }
        bool ReportProtection { get; }
        bool SchedulingReports { get; }
    }

    public interface IEvdaviaEvents
    {
        bool EventsDisabled { get; }
        ContinuationAction PostReportRun(bool Unattended, string RepositoryConnectionString, string IntegratedDBConnectionString, object ExcelWorkbook);
    }

    /// <summary>A message key and the text that replaces the host's own message.</summary>
    public class ResourceOverrider
    {
        public ResourceOverrider(string Key, string Value)
        {
            this.Key = Key;
            this.Value = Value;
        }

        public string Key { get; }
        public string Value { get; }
    }

    public class ResourceOverrideCollection : Collection<ResourceOverrider>
    {
    }

    public interface IReport
    {
        string Code { get; }
        string SystemCode { get; }
        string MuduleCode { get; }
        string Description { get; }
    }

    /// <summary>A report file to import, as the repository's import lists describe it.</summary>
    public interface IImportFile
    {
        string ID { get; }
        string Name { get; }
        string FilePath { get; }
        string ReportType { get; }
        long Revision { get; }
        string SystemType { get; }
        string TargetConnection { get; }
        string TargetFolder { get; }
    }

    public class EvdaviaObject
    {
        public string ID { get; set; }
        public string Name { get; set; }
        public EvdaviaObject Parent { get; set; }
    }

    public class EvdaviaCollection : Collection<EvdaviaObject>
    {
    }

    public class ImportFilesCollection : EvdaviaCollection
    {
    }

    public class ConnectionCollection : EvdaviaCollection
    {
    }
}

namespace Evdavia.NET.Interfaces.Metabase
{
    public interface IMetabaseUpdate
    {
        string Version { get; set; }
        string UpdateScript { get; set; }
        string RelevantOEMKey { get; set; }
    }

    public interface IMetabaseUpdateSet
    {
        MetabaseUpdateCollection All();
    }

    public class MetabaseUpdateCollection : Collection<IMetabaseUpdate>
    {
    }
}
