/*
 * Compares the reports a remote API offers with those already in the detected product's local
 * repository, lets the user tick which to fetch, and runs the download and import through a
 * ReportUpdater. On load the form sets up debug-only controls, sizes the window from the console
 * flag and the DPI factor, then calls ShowUpdates. ShowUpdates builds a fresh updater, reads the
 * existing report names from the repository database, asks the updater for instructions and lists
 * each one, keeping the instruction in the item's Tag. The Download click copies each item's check
 * state back into its instruction's Action and runs the updates, so ShowUpdates must have created
 * _updater first. _repos is set only when a debugger is attached and is used only by the backup
 * and restore buttons.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using System.Linq;
using Evdavia.NET;
using System.Diagnostics;
using DrameTra.ProductDetection;
using System.Threading.Tasks;

namespace DrameTra.ReportDistributor
{
    public partial class frmReportUpdate : Form
    {
        /// <summary>
        /// Running product of every scale factor passed to ScaleControl, starting at 1 × 1;
        /// frmReportUpdate_Load reads it to size the window and the first list column.
        /// </summary>
        SizeF currentScaleFactor = new SizeF(1, 1);
        /// <summary>
        /// Assigned only in frmReportUpdate_Load when a debugger is attached;
        /// btnBackupRepository_Click and btnRestoreRepository_Click call into it.
        /// </summary>
        Evdavia.NET.Repository _repos;
        /// <summary>
        /// Replaced by a new instance on every ShowUpdates call; btnImportNew_Click works on the
        /// instructions of the latest instance.
        /// </summary>
        ReportUpdater _updater;
        /// <summary>
        /// Set once by the constructor; it supplies the repository folder, the product name for the
        /// title and the product code sent to the updater.
        /// </summary>
        ISIDetect _currentDetectedProduct;
       
        #region Start of Application even handlers

        /// <summary>
        /// InitializeComponent runs first because the next lines write to designer-created
        /// controls. A designer title of "T" and a product named "P" give the title "T for P".
        /// </summary>
        public frmReportUpdate(ISIDetect DetectedProduct)
        {
            InitializeComponent();
            _currentDetectedProduct = DetectedProduct;
            txtRepositoryPath.Text = _currentDetectedProduct.RepositoryFolder;
            this.Text = this.Text + " for " + _currentDetectedProduct.ProductName;
        }

        /// <summary>
        /// Only drops the two references; nothing is disposed here.
        /// </summary>
        ~frmReportUpdate()
        {
            _repos = null;
            _updater = null;
        }

        protected override void ScaleControl(SizeF factor, BoundsSpecified specified)
        {
            base.ScaleControl(factor, specified);
            // Each ScaleControl call multiplies into the running factor rather than replacing it.
            // For example, a move from 96 to 144 DPI gives 1.5, and frmReportUpdate_Load multiplies its
            // design heights and the first column width by this product.
            currentScaleFactor = new SizeF(currentScaleFactor.Width * factor.Width, currentScaleFactor.Height * factor.Height);
        }

        /// <summary>
        /// Scans every argument from Environment.GetCommandLineArgs, which also returns the program
        /// path first. The test is a case-insensitive substring match, so "/console", "-Console"
        /// and "showconsole" all turn the console on.
        /// </summary>
        private bool ConsoleEnabled()
        {
            bool boolReturn = false;

            foreach (string strArg in Environment.GetCommandLineArgs())
            {
                if (strArg.ToUpperInvariant().Contains("CONSOLE"))
                {
                    boolReturn = true;
                    break;
                }
            }

            return boolReturn;
        }

        /// <summary>
        /// An async void event handler, so the try block is the only place its failures are caught;
        /// any failure shows the error and exits the application.
        /// </summary>
        private async void frmReportUpdate_Load(object sender, EventArgs e)
        {
            try
            {
                //Controls that must be hidden if the app is released... well at least not visible
                List<Control> hiddenControls = new List<Control>();
                hiddenControls.Add(btnBackupRepository);
                hiddenControls.Add(btnRestoreRepository);

                //Always hidden, unless the debugger is attached
                if (!Debugger.IsAttached)
                { 
                    foreach (Control c in hiddenControls)
                    {
                        c.Hide();
                    }

                    this.FormBorderStyle = FormBorderStyle.FixedSingle;
                    panelDebug.Enabled = false;
                }
                else
                {
                    this.FormBorderStyle = FormBorderStyle.Sizable;
                    panelDebug.Enabled = true;
                }
                //Set the height of the app based on whether the console is enabled
                if (ConsoleEnabled())
                {
                    this.Height = (int)(465 * currentScaleFactor.Height);
                }
                else
                {
                    this.Height = (int)(350 * currentScaleFactor.Height);
                }
                // set report list view images
                lstNewReports.SmallImageList = imageListSmall;
                // These replace the imgList that the designer assigned; each item added later uses
                // image index 0 from these lists.
                lstNewReports.LargeImageList = imageListLarge;
                // ShowUpdates passes this text to the updater as the API address. It matches what
                // optLiveServer_CheckedChanged writes, and optLiveServer starts checked.
                txtBaseURI.Text = "https://www.reportstore.example/sitemplates/api/";
                // The column width is scaled only after the list has been filled; a failure here
                // skips the debug setup and goes to the catch.
                await ShowUpdates();
                
                // Make sure item labels resize in high dpi modes
                lstNewReports.Columns[0].Width = (int)(lstNewReports.Columns[0].Width * currentScaleFactor.Width);

                //This block is really only needed if the debugger is attached..
                if (Debugger.IsAttached)
                {
                    // The session variable is set before Repositories is read, and the first
                    // repository in that collection becomes _repos.
                    Evdavia.NET.Application evdaviaApp = new Evdavia.NET.Application();
                    //Set the workspace to the current product repo
                    evdaviaApp.AddSessionVariable("@REPOS_PATH@", _currentDetectedProduct.RepositoryFolder);

                    //Get the Repository and point the events to this application
                    _repos = (Evdavia.NET.Repository)(evdaviaApp.Repositories[0]);
                    // All three repository events send their message through _updater_Status, so
                    // it appears at the top of the console and in lblDownloading.
                    _repos.Deleted += new Repository.DeletedEventHandler(_repos_Deleted);
                    _repos.BackedUp += new Repository.BackedUpEventHandler(_repos_BackedUp);
                    _repos.Restored += new Repository.RestoredEventHandler(_repos_Restored);
                    // The 0 to 100 range matches the whole-number percentages that
                    // _updater_Progress writes to both bars.
                    this.toolStripProgressBar1.Minimum = 0;
                    this.toolStripProgressBar1.Maximum = 100;
                    this.prgSimple.Minimum = 0;
                    this.prgSimple.Maximum = 100;
                    evdaviaApp = null;
                }
            }
            catch (Exception ex)
            {
                ErrorHandler.Show(ex);
                System.Windows.Forms.Application.Exit();
            }
            finally
            {

            }
        }

        private void _repos_Restored()
        {
            _updater_Status("Repository Restored");
        }

        private void _repos_BackedUp()
        {
            _updater_Status("Repository Backed Up");
        }

        private void _repos_Deleted()
        {
            _updater_Status("Repository Deleted");
        }

        #endregion

        /// <summary>
        /// Lets the user list the reports again, for example after choosing another server in the
        /// debug panel; errors are shown and the form stays open.
        /// </summary>
        private async void btnShowUpdates_Click(object sender, EventArgs e)
        {
            try
            {
                await ShowUpdates();
            }
            catch (Exception ex)
            {
                ErrorHandler.Show(ex);
            }
        }

        /// <summary>
        /// The steps run in this order: show the wait panel, clear the list, disable the main
        /// panel, build the updater from the URI and repository path boxes, attach the HTTP
        /// handlers, then await the instructions. There is no catch here, so failures reach the
        /// caller, while the finally block still hides the wait panel and re-enables the form.
        /// </summary>
        private async Task ShowUpdates()
        {
            string RepositoryPath = _currentDetectedProduct.RepositoryFolder;
            string strListMessages = "";
            int totalRows = 0;

            try
            {
                //Loading progress panel
                panelWait.Visible = true;
                lstNewReports.Items.Clear();
                this.SetBusy();
                _updater = new ReportUpdater(txtBaseURI.Text, txtRepositoryPath.Text);
                _updater.HttpMessage += new ReportUpdater.HttpStatusMessage(_updater_HttpMessage);
                _updater.HttpActionStarted += new ReportUpdater.HttpActionInitiated(_updater_HttpActionStarted);
                // Existing report names are read from evdavia.svd in the detected product's
                // repository folder.
                await _updater.SetImportInstructions(ExistingReportsInRepository(RepositoryPath + "\\evdavia.svd"), _currentDetectedProduct.Code);
                
                // The list is cleared again after the await, so it holds only the instructions
                // from this run.
                lstNewReports.Items.Clear();

                if (_updater.UpdateInstructions.Count > 0)
                {
                    totalRows = _updater.UpdateInstructions.Count;
                    foreach (ReportUpdateInstruction upd in _updater.UpdateInstructions)
                    {
                        AddImportInstructionToListview(upd);
                    }


                    // The three counts come from the updater after SetImportInstructions has
                    // finished. The summary goes to toolStripStatusLabel1 on the status strip.
                    strListMessages += string.Format("{0} new reports, {1} reports to update and {2} reports not needing update", _updater.NewReportCount.ToString(), _updater.UpdateReportCount.ToString(), _updater.NoUpdateReportCount.ToString());
                }
                else
                {
                    strListMessages += string.Format("There are no Import files (*.al_) in the Report update folder {0}", _updater.ReportUpdatePath);
                }

                this.toolStripStatusLabel1.Text = strListMessages;

            }
            finally
            {
                // Eight or more instructions use the compact List view, and seven or fewer use
                // large icons. If the instruction fetch throws, totalRows stays 0 and the view
                // becomes LargeIcon.
                if (totalRows > 7)
                {
                    lstNewReports.View = View.List;
                }
                else
                {
                    lstNewReports.View = View.LargeIcon;
                }
                panelWait.Visible = false;
                this.SetReady();
            }
        }

        /// <summary>
        /// New lines are put in front of the existing text, so the newest event is shown at the top
        /// of the console.
        /// </summary>
        private void _updater_HttpActionStarted(string Action, string Uri)
        {
            txtEvents.Text = Action + " - " + Uri + Environment.NewLine + txtEvents.Text;
        }

        private void _updater_HttpMessage(string Message)
        {
            txtEvents.Text = Message + Environment.NewLine + txtEvents.Text;
        }

        /// <summary>
        /// Only eImportNew instructions start checked; all other actions start unchecked. The eight
        /// sub-items follow the designer's column order, from System through Template Pack
        /// Description. The instruction is stored in Tag so the Download click can map each item
        /// back to it.
        /// </summary>
        private void AddImportInstructionToListview(ReportUpdateInstruction upd)
        {
            ListViewItem li = lstNewReports.Items.Add(upd.ImportFile.Name);
            switch (upd.Action)
            {
                case eReportUpdateAction.eImportNew:
                    {
                        li.Checked = true;
                        break;
                    }
                case eReportUpdateAction.eImportNewAndDeleteOld:
                    {

                        break;
                    }
                default:
                    {

                        break;
                    }
            }

            li.SubItems.Add(new ListViewItem.ListViewSubItem(li, upd.ImportFile.SystemType));
            li.SubItems.Add(new ListViewItem.ListViewSubItem(li, upd.ImportFile.ReportType));
            li.SubItems.Add(new ListViewItem.ListViewSubItem(li, upd.ImportFile.Revision.ToString()));
            li.SubItems.Add(new ListViewItem.ListViewSubItem(li, upd.ImportFile.FilePath));
            li.SubItems.Add(new ListViewItem.ListViewSubItem(li, upd.ImportFile.TargetFolder));
            li.SubItems.Add(new ListViewItem.ListViewSubItem(li, upd.ImportFile.TargetConnection));
            li.SubItems.Add(new ListViewItem.ListViewSubItem(li, upd.TemplatePackName));
            li.SubItems.Add(new ListViewItem.ListViewSubItem(li, upd.TemplatePackDescription));
            li.Tag = upd;
            li.ImageIndex = 0;
        }

        /// <summary>
        /// Does nothing unless at least one item is checked. Checked items become eImportNew and
        /// unchecked items become eNoActionRequired, so an unchecked eImportNewAndDeleteOld
        /// instruction is skipped too. After a successful run the form closes, unless a debugger is
        /// attached, in which case it stays open for another run.
        /// </summary>
        private async void btnImportNew_Click(object sender, EventArgs e)
        {
            try
            {
                if (!AssertReadyToDownloadAndImport()) return;
                SetBusy();
                txtEvents.Text = "";
                foreach (ListViewItem li in lstNewReports.Items)
                {
                    
                    ReportUpdateInstruction upd = (ReportUpdateInstruction)li.Tag;
                    if (li.Checked)
                        upd.Action = eReportUpdateAction.eImportNew;
                    else
                        upd.Action = eReportUpdateAction.eNoActionRequired;
                }
                // These handlers are attached only for a download run. Listing reports only HTTP
                // events through the handlers attached in ShowUpdates. They are taken off first, so
                // a second run on the same updater does not attach them twice.
                _updater.Status -= _updater_Status;
                _updater.Progress -= _updater_Progress;
                _updater.Started -= _updater_Started;
                _updater.Complete -= _updater_Complete;
                _updater.Status += _updater_Status;
                _updater.Progress += _updater_Progress;
                _updater.Started += _updater_Started;
                _updater.Complete += _updater_Complete;
                // The "no import files" branch applies only when the updater holds no instructions
                // at all.
                if (_updater.UpdateInstructions.Count > 0)
                {
                    await  _updater.RunAllUpdates();

                    txtEvents.Text = "Complete" + Environment.NewLine + Environment.NewLine + txtEvents.Text;
                    MessageBox.Show("Report Updates complete. These will now be available in your Contoso Insight Report Manager.", "Complete", MessageBoxButtons.OK, MessageBoxIcon.Information);

                    if (Debugger.IsAttached)
                    {
                        SetReady();
                    }
                    else
                    {
                        this.Close();
                    }
                }
                else
                {
                    MessageBox.Show(string.Format("There are no Report Import files in {0}", _updater.ReportUpdatePath), "No Import Files", MessageBoxButtons.OK, MessageBoxIcon.Information);
                }
            }
            catch (ReportDownloadException Ex)
            {
                // The download error text comes from InnerException. The import catch below also
                // puts Ex.Message into the text as the report name.
                txtEvents.Text += "Download Error Occurred : " + Ex.InnerException.Message + Environment.NewLine;
                ErrorHandler.ShowWithInner("An error occurred during the download, please try again.", Ex.InnerException);
                // Each catch calls _updater_Complete so the progress bars and the downloading
                // label are hidden again even after a failure.
                _updater_Complete();
            }
            catch (ReportImportException Ex)
            {
                txtEvents.Text = txtEvents.Text + "Import Error Occurred : Report " + Ex.Message + " : " + Ex.InnerException.Message  + Environment.NewLine;
                ErrorHandler.ShowWithInner("An error occurred during the import of report " + Ex.Message + ", please try again.", Ex.InnerException);
                _updater_Complete();
            }
            catch (Exception Ex)
            {
                txtEvents.Text += "Error Occurred : " + Ex.Message +  Environment.NewLine;
                ErrorHandler.Show(Ex);
                _updater_Complete();
            }
            finally
            {
                SetReady();
            }
        }

        /// <summary>
        /// Returning false leaves every instruction's Action as it was, because btnImportNew_Click
        /// returns before rewriting them.
        /// </summary>
        private bool AssertReadyToDownloadAndImport()
        {
            if (lstNewReports.CheckedItems.Count == 0)
            {
                MessageBox.Show(
                         "No reports have been selected for download. Please select some reports and then start the download."
                         , "Please select some reports", 
                         MessageBoxButtons.OK, MessageBoxIcon.Information);
                return false;
            }
            return true;
        }

        /// <summary>
        /// Writes the backup to a fixed file under C:\temp, creating the folder if needed;
        /// btnRestoreRepository_Click reads the same file back.
        /// </summary>
        private void btnBackupRepository_Click(object sender, EventArgs e)
        {
            try
            {
                SetBusy();
                if (!Directory.Exists("C:\\temp"))
                {
                    Directory.CreateDirectory("C:\\temp");
                }
                _repos.Backup("C:\\temp\\repos_backup.cab");
            }
            catch (Exception Ex)
            {
                ErrorHandler.Show(Ex);
            }
            finally
            {
                SetReady();
            }
        }

        /// <summary>
        /// Cursor.Current changes the cursor straight away, and this.Cursor keeps it while the
        /// mouse is over the form. Disabling panelMain blocks every list and button control, while
        /// panelWait sits outside panelMain and stays usable.
        /// </summary>
        private void SetBusy()
        {
            Cursor.Current = Cursors.WaitCursor;
            this.Cursor = Cursors.WaitCursor;
            this.panelMain.Enabled = false;
        }

        private void SetReady()
        {
            Cursor.Current = Cursors.Default;
            this.Cursor = Cursors.Default;
            this.panelMain.Enabled = true;
        }

        /// <summary>
        /// DoEvents handles pending window messages, so the console and label repaint while a long
        /// update is still running.
        /// </summary>
        private void _updater_Status(string Value)
        {
            txtEvents.Text = Value + Environment.NewLine + txtEvents.Text;
            lblDownloading.Text = Value;
            System.Windows.Forms.Application.DoEvents();
        }

        /// <summary>
        /// The percentage is cut to a whole number, so 99.7 shows as 99 %. ProgressBar.Value throws
        /// for values outside Minimum to Maximum, which here is 0 to 100.
        /// </summary>
        private void _updater_Progress(double Percentage)
        {
            toolStripStatusLabel1.Text = ((int)Percentage).ToString() + " %";
            toolStripProgressBar1.Value = (int)Percentage;
            prgSimple.Value = (int)Percentage;
            System.Windows.Forms.Application.DoEvents();
        }

        /// <summary>
        /// Hides the progress controls, resets both bars to 0 and clears the status text. The
        /// updater's Complete event and every failure path in btnImportNew_Click call it.
        /// </summary>
        private void _updater_Complete()
        {
            toolStripProgressBar1.Visible = false;
            prgSimple.Visible = false;
            lblDownloading.Visible = false;
            _updater_Progress(0);
            toolStripStatusLabel1.Text = "";
        }

        /// <summary>
        /// Shows the progress controls and starts the bars at 1 rather than 0, so a small part of
        /// the bar is filled as soon as work begins.
        /// </summary>
        private void _updater_Started()
        {
            toolStripProgressBar1.Visible = true;
            prgSimple.Visible = true;
            lblDownloading.Visible = true;
            _updater_Status("Processing...");
            _updater_Progress(1);
        }

        private void btnRestoreRepository_Click(object sender, EventArgs e)
        {
            try
            {
                SetBusy();
                _repos.Restore("C:\\temp\\repos_backup.cab");
            }
            catch (Exception Ex)
            {
                ErrorHandler.Show(Ex);
            }
            finally
            {
                SetReady();
            }
        }

        /// <summary>
        /// Opens the repository file through Jet OLEDB, reads id and name from the report table,
        /// and keeps only the second column of each row as text. Each row comes back as a
        /// List&lt;Object&gt;. An empty table gives an empty list, and any error is thrown again to
        /// ShowUpdates.
        /// </summary>
        private List<string> ExistingReportsInRepository(string RepositoryFile)
        {
            List<string> lstExisting = new List<string>();
            try
            {
                string strConn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source={0};Jet OLEDB:Database Password={1}";
                strConn = string.Format(strConn, RepositoryFile,"<repository-password>");
                DrameTra.Data.Access access = new DrameTra.Data.Access(strConn);
                access.DataAccessInternalTechnique = DrameTra.Data.eDataAccessInternalTechnique.eUseOLEDB;
                List<Object> results = access.RetrieveDataWithDataReader("SELECT id, name FROM report", "", null);

                foreach (List<Object> row in results)
                {
                    lstExisting.Add(row[1].ToString());
                }
            }
            catch (Exception Ex)
            {
                throw Ex;
            }

            return lstExisting;
        }

        /// <summary>
        /// Clicking the progress bar starts the same download and import as the Download button.
        /// </summary>
        private void prgSimple_Click(object sender, EventArgs e)
        {
            btnImportNew_Click(sender, e);
        }

        /// <summary>
        /// Changing the radio selection raises CheckedChanged on both the old and the new button.
        /// The Checked test lets only the newly selected server write its base URI, and the new URI
        /// takes effect on the next ShowUpdates.
        /// </summary>
        private void optDevServer_CheckedChanged(object sender, EventArgs e)
        {
            if (optDevServer.Checked)
            {
                txtBaseURI.Text = "https://localhost:44300/api";
            }
        }

        private void optTestServer_CheckedChanged(object sender, EventArgs e)
        {
            if (optTestServer.Checked)
            {
                txtBaseURI.Text = "https://localhost:443/api";
            }
        }

        private void optAzureServer_CheckedChanged(object sender, EventArgs e)
        {
            if (optAzureServer.Checked)
            {
                txtBaseURI.Text = "http://templatestore.example/api";
            }
        }

        private void optLiveServer_CheckedChanged(object sender, EventArgs e)
        {
            if (optLiveServer.Checked)
            {
                txtBaseURI.Text = "https://www.reportstore.example/sitemplates/api/";
            }
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            this.Close();
        }

        /// <summary>
        /// Only changes the check marks; btnImportNew_Click turns them into instruction actions
        /// when it runs.
        /// </summary>
        private void llSelectAll_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            foreach (ListViewItem li in lstNewReports.Items)
            {
                li.Checked = true;
            }
        }

        private void llSelectNone_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            foreach (ListViewItem li in lstNewReports.Items)
            {
                li.Checked = false;
            }
        }

        /// <summary>
        /// This button uses View.List, matching its "List View" tooltip, not the Details view with
        /// columns.
        /// </summary>
        private void btnDetails_Click(object sender, EventArgs e)
        {
            this.lstNewReports.View = View.List;
        }

        private void btnIcons_Click(object sender, EventArgs e)
        {
            this.lstNewReports.View = View.LargeIcon;
        }
    }
}
