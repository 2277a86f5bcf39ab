// Stand-in for the BI host (Evdavia.NET): the base that an integration plug-in derives from.
// It grants no licence and checks none: the host only reads what the plug-in answers.
using System.Drawing;
using Evdavia.NET.Interfaces;

namespace Evdavia.NET
{
    public abstract class Base
    {
        public abstract Types.eConnectionTypes DatabaseSystemType { get; }
        public abstract ILicensor Licensing { get; }
        public abstract IRepository Repository { get; }
        public abstract IWhiteLabelling WhiteLabelling { get; }
        public abstract IFeatureSupport FeautrueSupport { get; }
        public abstract IEvdaviaEvents AppEvents { get; }

        public class MyApplicationEvents : IEvdaviaEvents
        {
            public virtual bool EventsDisabled => true;

            public virtual ContinuationAction PostReportRun(bool Unattended, string RepositoryConnectionString, string IntegratedDBConnectionString, object ExcelWorkbook)
            {
                return ContinuationAction.Ok;
            }
        }

        public class MyFeatureSupport : IFeatureSupport
        {
            public virtual bool ETL => false;
            public virtual bool Tenanting => false;
            public virtual bool ShowProgressScreenOnReportStartUp => false;
            public virtual bool ChangeRepositoryLocation => false;
            public virtual bool DeskTopViewer => false;
            public virtual bool DirectQuery => false;
            public virtual bool ExportingReports => false;
            public virtual bool ImportingReports => false;
            public virtual bool ReportProtection => false;
            public virtual bool SchedulingReports => false;
        }

        public class MyIntegratedLicensing : ILicensor
        {
            public virtual long TrialMechanismDays => 0;
            public virtual bool AdministratorToolLicensed => false;
            public virtual string IntegrationKey => "";
            public virtual long ReportManagerLicenses => 0;
            public virtual string RegisteredCompanyName => "";
            public virtual string IntegrationPartner => "";
            public virtual bool AutomaticallyMigrateWorkstationLicenses => false;
        }

        public class MyRepository : IRepository
        {
            public virtual string Path => "";

            /// <summary>The host's default metadata cabinet, in the repository folder.</summary>
            public virtual string MetaDataCAB => System.IO.Path.Combine(Path, "MetaData.cab");

            /// <summary>The host's default templates cabinet, in the repository folder.</summary>
            public virtual string TemplatesCAB => System.IO.Path.Combine(Path, "Templates.cab");
        }

        public class MyWhiteLabelling : IWhiteLabelling
        {
            public virtual string ProductName => "";
            public virtual string WebSiteHomeURL => "";
            public virtual Image AdminToolIcon => null;
            public virtual Image ReportManagerIcon => null;
            public virtual Image OLAPIcon => null;
            public virtual Image ViewerIcon => null;
            public virtual Image AppIcon => null;
            public virtual Image LicenseManagerIcon => null;
            public virtual Image SecurityManagerIcon => null;
            public virtual string AdministratorAlias => "";
            public virtual string OLAPManagerAlias => "";
            public virtual string IntegratedProductName => "";
            public virtual string IntegratedProductVersion => "";
            public virtual Image SplashScreenImage => null;
            public virtual bool UseResourceOverriders => false;
            public virtual ResourceOverrideCollection ErrorMessagesResourceOverriders => new ResourceOverrideCollection();
            public virtual string PostRunEventOptionalOnReportsAlias => "";
        }
    }
}
