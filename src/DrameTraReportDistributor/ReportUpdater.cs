/*
 * Fetches the report templates offered for a product code from a web API, compares them with the
 * names of reports already in a local repository, and downloads and imports the missing ones.
 * SetImportInstructions must run first. It calls the API, turns each template into an import file
 * and then into an update instruction marked either import-new or no-action, and stores the list.
 * RunAllUpdates then checks target connections and folders, downloads each new report into a temp
 * folder under local application data, and imports and deletes each downloaded file. Repository
 * and HTTP events from the libraries are relayed to callers as this class's own Status,
 * HttpMessage and HttpActionStarted events, alongside Started, Progress and Complete.
 */
using Evdavia.NET;
using DrameTra.ReportLibrary;
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;

namespace DrameTra.ReportDistributor
{
    /// <summary>
    /// Holds one application and repository for its lifetime. All repository handlers are wired in
    /// the constructor, so events raised during imports reach this instance's subscribers.
    /// </summary>
    public class ReportUpdater
    {
        /// <summary>
        /// The first repository of objApp; every import and connection lookup in this class goes
        /// through it.
        /// </summary>
        private Evdavia.NET.Repository repos;
        private Evdavia.NET.Application objApp;
        private Evdavia.NET.Interfaces.ImportFilesCollection importfiles;
        /// <summary>
        /// Set by GetImportInstructions to the most recently fetched collection from the web API.
        /// </summary>
        private ImportFilesCollectionFromWebAPI importFilesCloud;
        /// <summary>
        /// Holds ReportUpdateInstruction objects and is null until SetImportInstructions completes,
        /// so RunAllUpdates, RunPreUpdateAssertions and UpdateInstructions depend on that call
        /// having finished.
        /// </summary>
        private ArrayList _allImportInstructions;
        private string _reportUpdateFolder = "";
        private string _webAPIBaseURI = "";

        public ReportUpdater(string WebAPIBaseURI, string RepositoryPath)
        {
            objApp = new Application();
            objApp.AddSessionVariable("@REPOS_PATH@", RepositoryPath);

            repos = (Evdavia.NET.Repository)objApp.Repositories[0];
            objApp.RepositoryCopied += new Application.RepositoryCopiedEventHandler(objApp_RepositoryCopied);
            repos.ReportDeleted += new Repository.ReportDeletedEventHandler(repos_ReportDeleted);
            repos.ContainerDeleted += new Repository.ContainerDeletedEventHandler(repos_ContainerDeleted);
            repos.ImportingReport += new Repository.ImportingReportEventHandler(repos_ImportingReport);
            repos.ReportImported += new Repository.ReportImportedEventHandler(repos_ReportImported);
            repos.ReportTemplateDeleted += new Repository.ReportTemplateDeletedEventHandler(repos_ReportTemplateDeleted);

            // Read once here; ReportUpdatePath returns this copy.
            _reportUpdateFolder = objApp.ReportUpdatePath;
            _webAPIBaseURI = WebAPIBaseURI;
        }

       
        /// <summary>
        /// Replaces any previous instructions, and each call makes a fresh request to the web API.
        /// </summary>
        public async Task SetImportInstructions(List<String> ExistingReportsInRepository, String SIProductCode)
        {
            _allImportInstructions = await GetImportInstructions(ExistingReportsInRepository, SIProductCode);
        }

        ~ReportUpdater()
        {
            objApp = null;
            repos = null;
            _allImportInstructions = null;
        }

        private async Task<ImportFilesCollectionFromWebAPI> GetImportFilesFromCloud(String SIProductCode)
        {
            try
            {
                ObjectRetriever retriever = new ObjectRetriever(_webAPIBaseURI);
                retriever.HttpStatusMessage += new ObjectRetriever.HttpStatus(retriever_HttpStatusMessage);
                retriever.HttpActionStarted += new ObjectRetriever.HttpActionInitiated(retriever_HttpActionStarted);

                // Returns one SITemplateTarget for each template the API offers for the product
                // code.
                List<SITemplateTarget> tCloud = await retriever.GetTemplateUpdates(SIProductCode);

                ImportFilesCollectionFromWebAPI importFilesCloud = new ImportFilesCollectionFromWebAPI();
                foreach (SITemplateTarget template in tCloud)
                {
                    // The ID is stored as a string, and FilePath gets a "WEB:" prefix, so template
                    // id 42 gives the FilePath "WEB:42".
                    ImportFileFromWebAPI i = new ImportFileFromWebAPI("");
                    i.ID = template.id.ToString();
                    i.Name = template.Name;
                    i.Parent = null;
                    i.TargetConnection = template.ConnectionName;
                    i.TargetFolder = template.FolderName;
                    i.TemplatePackName = template.TemplatePackName;
                    i.TemplatePackDescription = template.TemplatePackDescription;
                    i.FilePath = "WEB:" + i.ID;
                    importFilesCloud.Add(i);
                }
                return importFilesCloud;

            }
            catch (Exception e)
            {
                throw (e);
            }
        }  
    
        /// <summary>
        /// Relays the retriever's notice to this class's HttpActionStarted subscribers; nothing
        /// happens when none are attached.
        /// </summary>
        void retriever_HttpActionStarted(string Action, string Uri)
        {
            if (HttpActionStarted != null)
            {
                HttpActionStarted(Action, Uri); 
            }
        }

        void retriever_HttpStatusMessage(ObjectRetriever o, string Status)
        {
            if (HttpMessage != null)
            {
                HttpMessage(Status);
            }
        }

        /// <summary>
        /// Matching is by exact name, and List&lt;string&gt;.Contains uses default string equality,
        /// so it is case-sensitive. For example, existing ["Sales"] with templates "Sales" and
        /// "Stock" gives no-action for Sales and import-new for Stock. Order follows the API's
        /// list.
        /// </summary>
        private async Task<ArrayList> GetImportInstructions(List<String> ExistingReportsInRepository, String SIProductCode)
        {
            importFilesCloud = await GetImportFilesFromCloud(SIProductCode).ConfigureAwait(false); 
            ArrayList allItems = new ArrayList();

            ReportUpdateInstruction rInst = null;
            foreach (ImportFileFromWebAPI i in importFilesCloud)
            {
                eReportUpdateAction action;
                if (ExistingReportsInRepository.Contains(i.Name))
                {
                    action = eReportUpdateAction.eNoActionRequired;
                }
                else
                {
                    action = eReportUpdateAction.eImportNew;
                }
                rInst = new ReportUpdateInstruction(i, action, i.TargetFolder, i.TargetConnection, 
                    i.TemplatePackName, i.TemplatePackDescription );
                allItems.Add(rInst);
            }

            return allItems;
        }

        /// <summary>
        /// Calls RunPreUpdateAssertions first, so a missing target connection or folder throws
        /// before any file is downloaded.
        /// </summary>
        public async Task RunAllUpdates()
        {
            // Assert that all possible file targets have a valid connection
            RunPreUpdateAssertions();

            int parseCount = 0;
            int totalCount = 0;

            string SIDownloadPath = System.Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);

            SIDownloadPath = SIDownloadPath + "\\temp_sidownloads\\";

            // Each instruction advances progress once in the download pass and once in the import
            // pass. With 4 instructions totalCount is 8, so the first pass ends at 50 and the
            // second at 100.
            totalCount = (_allImportInstructions.Count * 2); // import instructions are parsed twice
            if (Started != null) Started();

            List<Task> allTasks = new List<Task>();
            int iFilesDownloadedFromCloud = 0;
            // Downloads run one at a time in instruction order; each is awaited before the next
            // instruction is looked at.
            foreach (ReportUpdateInstruction i in _allImportInstructions)
            {
                if (i.Action == eReportUpdateAction.eImportNew)
                {
                    ObjectRetriever retriever = new ObjectRetriever(_webAPIBaseURI);
                    retriever.HttpStatusMessage += new ObjectRetriever.HttpStatus(retriever_HttpStatusMessage);

                    if (!Directory.Exists(SIDownloadPath))
                    {
                        Directory.CreateDirectory(SIDownloadPath);
                    }

                    // Called only for its check: it throws if the report name would resolve
                    // outside the download folder, before anything is fetched.
                    GetDownloadFileName(SIDownloadPath, i.ImportFile.Name);
                    if (Status != null) Status(string.Format("Downloading: {0}", i.ImportFile.Name));
                    var t = retriever.RetrieveReportFromServer(Convert.ToInt32(i.ImportFile.ID), i.ImportFile.Name, SIDownloadPath);
                    t.ConfigureAwait(false);
                    await t;
                    if (t.IsFaulted) throw new Exception("Faulted Task");
                    if (t.Exception != null) throw new Exception(t.Exception.ToString());
                    // Completed tasks are kept so the count below shows whether anything was
                    // downloaded.
                    allTasks.Add(t);

                    iFilesDownloadedFromCloud++;
                }
               
                parseCount++;
                if (Progress != null)
                {
                    // Guards the division; with no instructions the loop body never runs anyway.
                    if (totalCount > 0)
                    {
                        Progress(100 * ((double)parseCount / totalCount));
                    }
                    else
                    {
                        Progress(100);
                    }
                }
            }
            // The import pass runs only when at least one download happened, so when every
            // instruction is no-action Progress stops at 50 before Complete fires.
            if (allTasks.Count > 0)
            {
                Task[] tasks = allTasks.ToArray();
                int downloadNumber = 0;
                // Only reports a numbered status message for each kept download task.
                foreach (Task t in tasks)
                {
                    try
                    {
                        downloadNumber = downloadNumber + 1;
                        if (Status != null) Status(string.Format("Downloading: {0}", downloadNumber.ToString()));
                    }
                    catch (Exception e)
                    {
                        throw new ReportDownloadException(downloadNumber.ToString(),e);
                    }
                }
                // Instructions are imported in the same order they were downloaded. The first
                // failure is wrapped in ReportImportException with the report name and stops the
                // remaining imports.
                foreach (ReportUpdateInstruction i in _allImportInstructions)
                {
                    try
                    {
                        if (i.Action != eReportUpdateAction.eNoActionRequired)
                        {
                            // Rebuilds the same path the download pass validated, from the same
                            // folder and report name.
                            string temp_SIDownloadFileName = GetDownloadFileName(SIDownloadPath, i.ImportFile.Name);
                            repos.ImportReport(temp_SIDownloadFileName,
                                i.DestinationConnection,
                                i.DestinationFolder);
                            System.Threading.Thread.Sleep(100);
                            // The temp file is removed only after ImportReport returns, and only
                            // if it is still present.
                            if (File.Exists(temp_SIDownloadFileName))
                            {
                                File.Delete(temp_SIDownloadFileName);
                            }
                        }
                        parseCount++;
                        if (Progress != null)
                        {
                            if (totalCount > 0)
                            {
                                Progress(100 * ((double)parseCount / totalCount));
                            }
                            else
                            {
                                Progress(100);
                            }
                        }
                    }
                    catch (Exception e)
                    {
                        throw new ReportImportException(i.ImportFile.Name, e);
                    }
                }
            }

            if (null != Complete)
            {
                Complete();
            }

        }

        /// <summary>
        /// Builds downloadPath + reportName + ".al_" and rejects names that escape the folder. With
        /// downloadPath "D:\dl\", "Sales" gives "D:\dl\Sales.al_", while "..\Sales" resolves to
        /// "D:\Sales.al_", which lacks the "D:\dl\" prefix and throws. The prefix comparison
        /// ignores case.
        /// </summary>
        private static string GetDownloadFileName(string downloadPath, string reportName)
        {
            string fileName = downloadPath + reportName + ".al_";
            string baseFull = Path.GetFullPath(downloadPath);
            // The trailing separator stops a sibling folder such as "D:\dlx\" from passing as a
            // match for "D:\dl".
            if (!baseFull.EndsWith(Path.DirectorySeparatorChar.ToString()))
            {
                baseFull += Path.DirectorySeparatorChar;
            }
            if (!Path.GetFullPath(fileName).StartsWith(baseFull, StringComparison.OrdinalIgnoreCase))
            {
                throw new Exception(string.Format("The report name [{0}] does not resolve to a file in the download folder", reportName));
            }
            return fileName;
        }

        public ArrayList UpdateInstructions { get { return _allImportInstructions; } }

        /// <summary>
        /// Public, so callers can validate without running the updates. Only instructions that need
        /// action are checked. An empty target connection or folder throws with the file's
        /// FilePath, and each distinct connection name must match at least one connection in the
        /// repository.
        /// </summary>
        public void RunPreUpdateAssertions()
        {
            ArrayList targetConnections = new ArrayList();
            foreach (ReportUpdateInstruction i in _allImportInstructions)
            {
                if (i.Action != eReportUpdateAction.eNoActionRequired)
                {
                    if (i.ImportFile.TargetConnection.Length == 0)
                    {
                        throw new Exception(string.Format("The import file [{0}] has no Target connection specified", i.ImportFile.FilePath));
                    }
                    if (i.ImportFile.TargetFolder.Length == 0)
                    {
                        throw new Exception(string.Format("The import file [{0}] has no Target Folder specified", i.ImportFile.FilePath));
                    }
                    // Keeps each connection name once, so the repository is queried once per name.
                    if (!targetConnections.Contains(i.ImportFile.TargetConnection))
                    {
                        targetConnections.Add(i.ImportFile.TargetConnection);
                    }
                }
            }

            foreach (string s in targetConnections)
            {
                Evdavia.NET.Interfaces.ConnectionCollection connections = repos.Connections(s);
                if (connections.Count <= 0)
                {
                    throw new Exception(string.Format("The connection {0} does not exist in the Repository.", s));
                }
            }
        }


        int _newReportCount = 0;
        public int NewReportCount { get { return _newReportCount; } }

        int _updateReportCount = 0;
        public int UpdateReportCount { get { return _updateReportCount; } }

        int _noUpdateRequired = 0;
        public int NoUpdateReportCount { get { return _noUpdateRequired; } }

        public string ReportUpdatePath { get { return _reportUpdateFolder; } }

        #region Events
        public delegate void StatusEventHandler(string Value);
        public event StatusEventHandler Status;
        public delegate void ProgressEventHandler(double Percentage);
        public event ProgressEventHandler Progress;

        public delegate void StartedEventHandler();
        public event StartedEventHandler Started;
        public delegate void CompleteEventHandler();
        public event CompleteEventHandler Complete;

        public delegate void HttpStatusMessage(string Message);
        public event HttpStatusMessage HttpMessage;

        public delegate void HttpActionInitiated(string Action, string Uri);
        public event HttpActionInitiated HttpActionStarted;
                
        /// <summary>
        /// These handlers turn repository and application events into Status messages; with no
        /// Status subscriber they do nothing.
        /// </summary>
        void repos_ImportingReport(string FileName)
        {
            if (Status != null) Status("Importing Report : " + FileName);
        }

        void repos_ReportTemplateDeleted(string FileName)
        {
            if (Status != null) Status("Report Template Deleted : " + FileName);
        }

        void repos_ReportImported(string FileName)
        {
            if (Status != null) Status("Report Imported : " + FileName);
        }

        void objApp_RepositoryCopied(string from, string to)
        {
            if (Status != null) Status("Repository Copied from : " + from + " --> " + to);
        }

        void repos_ContainerDeleted(int ID, string Name)
        {
            if (Status != null) Status("Container Deleted : " + ID + " : " + Name);
        }

        void repos_ReportDeleted(int ID, string Name)
        {
            if (Status != null) Status("Report Deleted : " + ID + " : " + Name);
        }

        #endregion
    }
}
