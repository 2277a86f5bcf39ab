// Stand-in for the BI host (Evdavia.NET): the application, its session and its repository.
// The repository is a folder, named by the @REPOS_PATH@ session variable, that holds:
//   connections.txt  the connections the repository knows, one name a line
//   reports.txt      one report a line: folder|name|connection|published (1 or 0)[|description]
//   Reports/         the imported report files, one folder each
//   runs.log, launches.log, users.txt  what was run, launched and synchronised
using System;
using System.Collections.Generic;
using System.IO;
using System.IO.Compression;
using System.Linq;
using Evdavia.NET.Interfaces;

namespace Evdavia.NET
{
    /// <summary>The session variables of this process, shared by the application and the integrator.</summary>
    internal static class Session
    {
        internal static readonly Dictionary<string, string> Variables = new Dictionary<string, string>();

        internal static string RepositoryPath
        {
            get
            {
                string path;
                if (Variables.TryGetValue("@REPOS_PATH@", out path) && !string.IsNullOrEmpty(path)) return path;
                return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Evdavia", "Repository");
            }
        }

        internal static void Log(string file, string line)
        {
            Directory.CreateDirectory(RepositoryPath);
            File.AppendAllText(Path.Combine(RepositoryPath, file), line + Environment.NewLine);
        }
    }

    public class Application
    {
        public delegate void RepositoryCopiedEventHandler(string from, string to);
        public event RepositoryCopiedEventHandler RepositoryCopied;

        public void AddSessionVariable(string Name, string Value)
        {
            Session.Variables[Name] = Value;
        }

        /// <summary>The repository that the session names, as the only one.</summary>
        public List<Repository> Repositories => new List<Repository> { new Repository(Session.RepositoryPath) };

        /// <summary>Where report update files are looked for: Updates in the repository folder.</summary>
        public string ReportUpdatePath => Path.Combine(Session.RepositoryPath, "Updates");
    }

    public class Repository
    {
        public delegate void ReportDeletedEventHandler(int ID, string Name);
        public delegate void ContainerDeletedEventHandler(int ID, string Name);
        public delegate void ImportingReportEventHandler(string FileName);
        public delegate void ReportImportedEventHandler(string FileName);
        public delegate void ReportTemplateDeletedEventHandler(string FileName);
        public delegate void DeletedEventHandler();
        public delegate void BackedUpEventHandler();
        public delegate void RestoredEventHandler();

        public event ReportDeletedEventHandler ReportDeleted;
        public event ContainerDeletedEventHandler ContainerDeleted;
        public event ImportingReportEventHandler ImportingReport;
        public event ReportImportedEventHandler ReportImported;
        public event ReportTemplateDeletedEventHandler ReportTemplateDeleted;
        public event DeletedEventHandler Deleted;
        public event BackedUpEventHandler BackedUp;
        public event RestoredEventHandler Restored;

        private readonly string _path;

        public Repository(string path)
        {
            _path = path;
        }

        public string User { get; set; }
        public string TenantCode { get; set; }

        private string File(string name) => Path.Combine(_path, name);

        private List<string[]> ReportLines()
        {
            if (!System.IO.File.Exists(File("reports.txt"))) return new List<string[]>();
            return System.IO.File.ReadAllLines(File("reports.txt")).Where(l => l.Trim().Length > 0)
                .Select(l => l.Split('|')).ToList();
        }

        private EvdaviaCollection ReportsWhere(Func<string[], bool> keep)
        {
            var result = new EvdaviaCollection();
            var lines = ReportLines();
            for (int i = 0; i < lines.Count; i++)
                if (keep(lines[i])) result.Add(new Report(i + 1, lines[i]));
            return result;
        }

        private static bool IsPublished(string[] report) => report.Length > 3 && report[3] == "1";

        public EvdaviaCollection Reports => ReportsWhere(r => true);

        public EvdaviaCollection PublishedReports => ReportsWhere(IsPublished);

        public EvdaviaCollection Folders
        {
            get
            {
                var result = new EvdaviaCollection();
                foreach (string folder in ReportLines().Select(r => r[0]).Distinct())
                    result.Add(new Folder(this, result.Count + 1, folder));
                return result;
            }
        }

        internal EvdaviaCollection ReportsIn(string folder, bool publishedOnly)
        {
            return ReportsWhere(r => r[0] == folder && (!publishedOnly || IsPublished(r)));
        }

        /// <summary>The connections of that name that the repository knows.</summary>
        public ConnectionCollection Connections(string Name)
        {
            var result = new ConnectionCollection();
            if (System.IO.File.Exists(File("connections.txt")))
                foreach (string c in System.IO.File.ReadAllLines(File("connections.txt")).Select(l => l.Trim()))
                    if (c.Length > 0 && string.Equals(c, Name, StringComparison.OrdinalIgnoreCase))
                        result.Add(new EvdaviaObject { ID = (result.Count + 1).ToString(), Name = c });
            return result;
        }

        /// <summary>Copies the report file into the folder and lists it, replacing a report of the same name there.</summary>
        public void ImportReport(string FileName, string Connection, string Folder)
        {
            ImportingReport?.Invoke(FileName);
            string name = Path.GetFileNameWithoutExtension(FileName.Replace('\\', '/'));
            Directory.CreateDirectory(Path.Combine(_path, "Reports", Folder));
            System.IO.File.Copy(FileName, Path.Combine(_path, "Reports", Folder, name + ".al_"), true);
            var lines = ReportLines().Where(r => !(r[0] == Folder && r[1] == name)).Select(r => string.Join("|", r)).ToList();
            lines.Add(string.Join("|", Folder, name, Connection, "0"));
            System.IO.File.WriteAllLines(File("reports.txt"), lines);
            ReportImported?.Invoke(FileName);
        }

        /// <summary>Writes the whole repository folder into one archive.</summary>
        public void Backup(string FileName)
        {
            if (System.IO.File.Exists(FileName)) System.IO.File.Delete(FileName);
            ZipFile.CreateFromDirectory(_path, FileName);
            BackedUp?.Invoke();
        }

        /// <summary>Replaces the repository folder's contents with those of a backup.</summary>
        public void Restore(string FileName)
        {
            using (var archive = ZipFile.OpenRead(FileName))
            {
                foreach (string f in Directory.GetFiles(_path)) System.IO.File.Delete(f);
                foreach (string d in Directory.GetDirectories(_path)) Directory.Delete(d, true);
                archive.ExtractToDirectory(_path);
            }
            Restored?.Invoke();
        }
    }

    public class Report : EvdaviaObject, IReport
    {
        internal Report(int id, string[] line)
        {
            ID = id.ToString();
            Name = line[1];
            MuduleCode = line[0];
            SystemCode = line.Length > 2 ? line[2] : "";
            Description = line.Length > 4 ? line[4] : "";
        }

        public string Code => Name;
        public string SystemCode { get; }
        public string MuduleCode { get; }
        public string Description { get; }

        public void Run()
        {
            Session.Log("runs.log", Name);
        }
    }

    public class Folder : EvdaviaObject
    {
        private readonly Repository _repository;

        internal Folder(Repository repository, int id, string name)
        {
            _repository = repository;
            ID = id.ToString();
            Name = name;
        }

        public EvdaviaCollection Reports => _repository.ReportsIn(Name, false);
        public EvdaviaCollection PublishedReports => _repository.ReportsIn(Name, true);
    }
}
