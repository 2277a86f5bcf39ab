// Stand-in for the BI host's Integration SDK (Evdavia.NET.Integration.SDK) and its COM bridge.
// It grants no licence and checks none; launches and user synchronisation are written to the
// repository folder that the @REPOS_PATH@ session variable names.
using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;

namespace Evdavia.NET.Integration.SDK
{
    public class SystemUserDetails
    {
        public string User { get; set; }
    }

    public class DatabaseConnectionDetails
    {
        public string Server { get; set; }
        public string Catalog { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
    }

    public class Integrator
    {
        public SystemUserDetails SystemUser { get; } = new SystemUserDetails();
        public string TenantCode { get; set; }
        public DatabaseConnectionDetails DatabaseConnectionDetails { get; } = new DatabaseConnectionDetails();
        public Launcher Launcher { get; } = new Launcher();

        public void AddSessionVariable(string Name, string Value, bool Overwrite)
        {
            if (Overwrite || !Session.Variables.ContainsKey(Name)) Session.Variables[Name] = Value;
        }

        public void LoadLicenseIntegrationLibrary()
        {
        }

        /// <summary>Lists each user, and each administrator, in users.txt of the repository.</summary>
        public void SyncUsers(string[] Users, string[] AdminUsers, string Password, string TenantCode)
        {
            foreach (string user in Users.Where(u => u.Length > 0))
                Session.Log("users.txt", string.Join("|", TenantCode, user, AdminUsers.Contains(user) ? "admin" : "user"));
        }
    }

    /// <summary>Starts the host's tools; here each launch is logged and answers 0.</summary>
    public class Launcher
    {
        private int Launch(string tool)
        {
            Session.Log("launches.log", tool);
            return 0;
        }

        public int LaunchReportManager() => Launch("ReportManager");
        public int LaunchAdministratorTool() => Launch("AdministratorTool");
        public int LaunchSecurityManager() => Launch("SecurityManager");
        public int LaunchLicenseManager() => Launch("LicenseManager");
        public int LaunchOLAPManager() => Launch("OLAPManager");
        public int LaunchViewer() => Launch("Viewer");
        public int LaunchCommunity() => Launch("Community");
        public int LaunchReport(long Id) => Launch("Report " + Id);
    }
}

namespace Evdavia.NET4.COM
{
    /// <summary>
    /// The COM bridge: creates a .NET class of the host for a COM client. The type is looked up in
    /// the named assembly (file and type names in any case, as on Windows); the Integration SDK's
    /// classes are part of this stand-in, so a folder without that assembly is served from here.
    /// </summary>
    [ComVisible(true)]
    [ProgId("Evdavia.NET4.COM.Bridge")]
    public class Bridge
    {
        public object GetObject(string AssemblyPath, string TypeName)
        {
            string path = AssemblyPath.Replace('\\', '/');
            string folder = Path.GetDirectoryName(path);
            string file = Directory.Exists(folder)
                ? Directory.GetFiles(folder).FirstOrDefault(f => string.Equals(Path.GetFileName(f), Path.GetFileName(path), StringComparison.OrdinalIgnoreCase))
                : null;
            Assembly assembly = file != null ? Assembly.LoadFrom(file) : typeof(Bridge).Assembly;
            return Activator.CreateInstance(assembly.GetType(TypeName, true, true));
        }
    }
}
