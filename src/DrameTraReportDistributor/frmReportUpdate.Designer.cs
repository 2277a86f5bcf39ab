namespace DrameTra.ReportDistributor
{
    partial class frmReportUpdate
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.TextBox txtEvents;
        private System.Windows.Forms.Button btnShowUpdates;
        private System.Windows.Forms.Button btnImportNew;
        private System.Windows.Forms.StatusStrip statusBar;
        private System.Windows.Forms.ToolStripStatusLabel toolStripStatusLabel1;
        private System.Windows.Forms.TextBox txtRepositoryPath;
        private System.Windows.Forms.Label lblRepositoryPath;
        private System.Windows.Forms.ToolStripProgressBar toolStripProgressBar1;
        private System.Windows.Forms.Button btnRestoreRepository;
        private System.Windows.Forms.Label lblBaseURI;
        private System.Windows.Forms.TextBox txtBaseURI;
        private System.Windows.Forms.ProgressBar prgSimple;
        private System.Windows.Forms.RadioButton optDevServer;
        private System.Windows.Forms.RadioButton optTestServer;
        private System.Windows.Forms.RadioButton optAzureServer;
        private System.Windows.Forms.RadioButton optLiveServer;
        private System.Windows.Forms.ImageList imgList;
        private System.Windows.Forms.Button btnBackupRepository;
        private System.Windows.Forms.ImageList imageListSmall;
        private System.Windows.Forms.ImageList imageListLarge;
        private System.Windows.Forms.Button btnClose;
        private System.Windows.Forms.ListView lstNewReports;
        private System.Windows.Forms.ColumnHeader colFile;
        private System.Windows.Forms.ColumnHeader colSystemCode;
        private System.Windows.Forms.ColumnHeader colType;
        private System.Windows.Forms.ColumnHeader colRevision;
        private System.Windows.Forms.ColumnHeader colPath;
        private System.Windows.Forms.ColumnHeader colRMFolder;
        private System.Windows.Forms.ColumnHeader colTargetConnection;
        private System.Windows.Forms.ColumnHeader colTemplatePack;
        private System.Windows.Forms.ColumnHeader colTemplatePackDesc;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.LinkLabel llSelectNone;
        private System.Windows.Forms.LinkLabel llSelectAll;
        private System.Windows.Forms.Button btnDetails;
        private System.Windows.Forms.Button btnIcons;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label lblDownloading;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Panel panelDebug;
        private System.Windows.Forms.ToolTip toolTipMain;
        private System.Windows.Forms.Panel panelMain;
        private System.Windows.Forms.Panel panelWait;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.ProgressBar progressBar1;

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmReportUpdate));
            this.txtEvents = new System.Windows.Forms.TextBox();
            this.btnShowUpdates = new System.Windows.Forms.Button();
            this.btnImportNew = new System.Windows.Forms.Button();
            this.statusBar = new System.Windows.Forms.StatusStrip();
            this.toolStripStatusLabel1 = new System.Windows.Forms.ToolStripStatusLabel();
            this.toolStripProgressBar1 = new System.Windows.Forms.ToolStripProgressBar();
            this.txtRepositoryPath = new System.Windows.Forms.TextBox();
            this.lblRepositoryPath = new System.Windows.Forms.Label();
            this.btnRestoreRepository = new System.Windows.Forms.Button();
            this.imgList = new System.Windows.Forms.ImageList(this.components);
            this.lblBaseURI = new System.Windows.Forms.Label();
            this.txtBaseURI = new System.Windows.Forms.TextBox();
            this.prgSimple = new System.Windows.Forms.ProgressBar();
            this.optDevServer = new System.Windows.Forms.RadioButton();
            this.optTestServer = new System.Windows.Forms.RadioButton();
            this.optAzureServer = new System.Windows.Forms.RadioButton();
            this.optLiveServer = new System.Windows.Forms.RadioButton();
            this.btnBackupRepository = new System.Windows.Forms.Button();
            this.imageListSmall = new System.Windows.Forms.ImageList(this.components);
            this.imageListLarge = new System.Windows.Forms.ImageList(this.components);
            this.btnClose = new System.Windows.Forms.Button();
            this.lstNewReports = new System.Windows.Forms.ListView();
            this.colFile = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.colSystemCode = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.colType = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.colRevision = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.colPath = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.colRMFolder = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.colTargetConnection = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.colTemplatePack = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.colTemplatePackDesc = ((System.Windows.Forms.ColumnHeader)(new System.Windows.Forms.ColumnHeader()));
            this.label2 = new System.Windows.Forms.Label();
            this.llSelectNone = new System.Windows.Forms.LinkLabel();
            this.llSelectAll = new System.Windows.Forms.LinkLabel();
            this.btnDetails = new System.Windows.Forms.Button();
            this.btnIcons = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.lblDownloading = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.panelDebug = new System.Windows.Forms.Panel();
            this.toolTipMain = new System.Windows.Forms.ToolTip(this.components);
            this.panelMain = new System.Windows.Forms.Panel();
            this.panelWait = new System.Windows.Forms.Panel();
            this.label4 = new System.Windows.Forms.Label();
            this.progressBar1 = new System.Windows.Forms.ProgressBar();
            this.statusBar.SuspendLayout();
            this.panelDebug.SuspendLayout();
            this.panelMain.SuspendLayout();
            this.panelWait.SuspendLayout();
            this.SuspendLayout();
            // 
            // txtEvents
            // 
            this.txtEvents.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right));
            this.txtEvents.Location = new System.Drawing.Point(14, 342);
            this.txtEvents.Multiline = true;
            this.txtEvents.Name = "txtEvents";
            this.txtEvents.ReadOnly = true;
            this.txtEvents.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.txtEvents.Size = new System.Drawing.Size(724, 66);
            this.txtEvents.TabIndex = 4;
            this.txtEvents.TabStop = false;
            // 
            // btnShowUpdates
            // 
            this.btnShowUpdates.Location = new System.Drawing.Point(390, 36);
            this.btnShowUpdates.Name = "btnShowUpdates";
            this.btnShowUpdates.Size = new System.Drawing.Size(146, 30);
            this.btnShowUpdates.TabIndex = 6;
            this.btnShowUpdates.Text = "Show Pending Updates";
            this.btnShowUpdates.UseVisualStyleBackColor = true;
            this.btnShowUpdates.Click += new System.EventHandler(this.btnShowUpdates_Click);
            // 
            // btnImportNew
            // 
            this.btnImportNew.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnImportNew.Font = new System.Drawing.Font("Segoe WP", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnImportNew.Location = new System.Drawing.Point(512, 269);
            this.btnImportNew.Name = "btnImportNew";
            this.btnImportNew.Size = new System.Drawing.Size(110, 29);
            this.btnImportNew.TabIndex = 0;
            this.btnImportNew.Text = "Download";
            this.toolTipMain.SetToolTip(this.btnImportNew, "Download and Import Selected Reports");
            this.btnImportNew.UseVisualStyleBackColor = true;
            this.btnImportNew.Click += new System.EventHandler(this.btnImportNew_Click);
            // 
            // statusBar
            // 
            this.statusBar.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripStatusLabel1,
            this.toolStripProgressBar1});
            this.statusBar.Location = new System.Drawing.Point(0, 570);
            this.statusBar.Name = "statusBar";
            this.statusBar.Size = new System.Drawing.Size(824, 22);
            this.statusBar.TabIndex = 17;
            this.statusBar.Visible = false;
            // 
            // toolStripStatusLabel1
            // 
            this.toolStripStatusLabel1.Name = "toolStripStatusLabel1";
            this.toolStripStatusLabel1.Size = new System.Drawing.Size(0, 17);
            // 
            // toolStripProgressBar1
            // 
            this.toolStripProgressBar1.Name = "toolStripProgressBar1";
            this.toolStripProgressBar1.Size = new System.Drawing.Size(100, 16);
            this.toolStripProgressBar1.Visible = false;
            // 
            // txtRepositoryPath
            // 
            this.txtRepositoryPath.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.txtRepositoryPath.BackColor = System.Drawing.SystemColors.MenuBar;
            this.txtRepositoryPath.Location = new System.Drawing.Point(116, 10);
            this.txtRepositoryPath.Name = "txtRepositoryPath";
            this.txtRepositoryPath.ReadOnly = true;
            this.txtRepositoryPath.Size = new System.Drawing.Size(595, 20);
            this.txtRepositoryPath.TabIndex = 21;
            // 
            // lblRepositoryPath
            // 
            this.lblRepositoryPath.AutoSize = true;
            this.lblRepositoryPath.Location = new System.Drawing.Point(13, 13);
            this.lblRepositoryPath.Name = "lblRepositoryPath";
            this.lblRepositoryPath.Size = new System.Drawing.Size(82, 13);
            this.lblRepositoryPath.TabIndex = 20;
            this.lblRepositoryPath.Text = "Repository Path";
            // 
            // btnRestoreRepository
            // 
            this.btnRestoreRepository.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnRestoreRepository.Location = new System.Drawing.Point(635, 45);
            this.btnRestoreRepository.Name = "btnRestoreRepository";
            this.btnRestoreRepository.Size = new System.Drawing.Size(76, 53);
            this.btnRestoreRepository.TabIndex = 24;
            this.btnRestoreRepository.Text = "Restore Repository";
            this.btnRestoreRepository.UseVisualStyleBackColor = true;
            this.btnRestoreRepository.Click += new System.EventHandler(this.btnRestoreRepository_Click);
            // 
            // imgList
            // 
            this.imgList.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imgList.ImageStream")));
            this.imgList.TransparentColor = System.Drawing.Color.Transparent;
            this.imgList.Images.SetKeyName(0, "report-icon.png");
            this.imgList.Images.SetKeyName(1, "SIRCv4_96x96.png");
            // 
            // lblBaseURI
            // 
            this.lblBaseURI.AutoSize = true;
            this.lblBaseURI.Location = new System.Drawing.Point(15, 85);
            this.lblBaseURI.Name = "lblBaseURI";
            this.lblBaseURI.Size = new System.Drawing.Size(73, 13);
            this.lblBaseURI.TabIndex = 28;
            this.lblBaseURI.Text = "API Base URI";
            // 
            // txtBaseURI
            // 
            this.txtBaseURI.Location = new System.Drawing.Point(116, 82);
            this.txtBaseURI.Name = "txtBaseURI";
            this.txtBaseURI.Size = new System.Drawing.Size(420, 20);
            this.txtBaseURI.TabIndex = 27;
            this.txtBaseURI.Text = "http://templatestore.example/api";
            // 
            // prgSimple
            // 
            this.prgSimple.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.prgSimple.BackColor = System.Drawing.Color.White;
            this.prgSimple.Location = new System.Drawing.Point(16, 270);
            this.prgSimple.Name = "prgSimple";
            this.prgSimple.Size = new System.Drawing.Size(466, 28);
            this.prgSimple.TabIndex = 30;
            this.prgSimple.Visible = false;
            this.prgSimple.Click += new System.EventHandler(this.prgSimple_Click);
            // 
            // optDevServer
            // 
            this.optDevServer.AutoSize = true;
            this.optDevServer.Location = new System.Drawing.Point(14, 36);
            this.optDevServer.Name = "optDevServer";
            this.optDevServer.Size = new System.Drawing.Size(203, 17);
            this.optDevServer.TabIndex = 31;
            this.optDevServer.Text = "Dev Server (IIS Express with VStudio)";
            this.optDevServer.UseVisualStyleBackColor = true;
            this.optDevServer.CheckedChanged += new System.EventHandler(this.optDevServer_CheckedChanged);
            // 
            // optTestServer
            // 
            this.optTestServer.AutoSize = true;
            this.optTestServer.Location = new System.Drawing.Point(14, 59);
            this.optTestServer.Name = "optTestServer";
            this.optTestServer.Size = new System.Drawing.Size(131, 17);
            this.optTestServer.TabIndex = 32;
            this.optTestServer.Text = "Test Server (IIS Local)";
            this.optTestServer.UseVisualStyleBackColor = true;
            this.optTestServer.CheckedChanged += new System.EventHandler(this.optTestServer_CheckedChanged);
            // 
            // optAzureServer
            // 
            this.optAzureServer.AutoSize = true;
            this.optAzureServer.Location = new System.Drawing.Point(233, 36);
            this.optAzureServer.Name = "optAzureServer";
            this.optAzureServer.Size = new System.Drawing.Size(116, 17);
            this.optAzureServer.TabIndex = 33;
            this.optAzureServer.Text = "Test Server (Azure)";
            this.optAzureServer.UseVisualStyleBackColor = true;
            this.optAzureServer.CheckedChanged += new System.EventHandler(this.optAzureServer_CheckedChanged);
            // 
            // optLiveServer
            // 
            this.optLiveServer.AutoSize = true;
            this.optLiveServer.Checked = true;
            this.optLiveServer.Location = new System.Drawing.Point(233, 59);
            this.optLiveServer.Name = "optLiveServer";
            this.optLiveServer.Size = new System.Drawing.Size(151, 17);
            this.optLiveServer.TabIndex = 34;
            this.optLiveServer.TabStop = true;
            this.optLiveServer.Text = "Live Server (reportstore.example)";
            this.optLiveServer.UseVisualStyleBackColor = true;
            this.optLiveServer.CheckedChanged += new System.EventHandler(this.optLiveServer_CheckedChanged);
            // 
            // btnBackupRepository
            // 
            this.btnBackupRepository.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnBackupRepository.Location = new System.Drawing.Point(552, 45);
            this.btnBackupRepository.Name = "btnBackupRepository";
            this.btnBackupRepository.Size = new System.Drawing.Size(77, 53);
            this.btnBackupRepository.TabIndex = 22;
            this.btnBackupRepository.Text = "Backup Repository";
            this.btnBackupRepository.UseVisualStyleBackColor = true;
            this.btnBackupRepository.Click += new System.EventHandler(this.btnBackupRepository_Click);
            // 
            // imageListSmall
            // 
            this.imageListSmall.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListSmall.ImageStream")));
            this.imageListSmall.TransparentColor = System.Drawing.Color.Transparent;
            this.imageListSmall.Images.SetKeyName(0, "report-icon_16.png");
            // 
            // imageListLarge
            // 
            this.imageListLarge.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageListLarge.ImageStream")));
            this.imageListLarge.TransparentColor = System.Drawing.Color.Transparent;
            this.imageListLarge.Images.SetKeyName(0, "report-icon_50.png");
            // 
            // btnClose
            // 
            this.btnClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnClose.Font = new System.Drawing.Font("Segoe WP", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnClose.Location = new System.Drawing.Point(628, 269);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(110, 29);
            this.btnClose.TabIndex = 1;
            this.btnClose.Text = "Close";
            this.toolTipMain.SetToolTip(this.btnClose, "Close");
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // lstNewReports
            // 
            this.lstNewReports.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.lstNewReports.BackColor = System.Drawing.Color.WhiteSmoke;
            this.lstNewReports.CheckBoxes = true;
            this.lstNewReports.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colFile,
            this.colSystemCode,
            this.colType,
            this.colRevision,
            this.colPath,
            this.colRMFolder,
            this.colTargetConnection,
            this.colTemplatePack,
            this.colTemplatePackDesc});
            this.lstNewReports.Location = new System.Drawing.Point(16, 36);
            this.lstNewReports.Name = "lstNewReports";
            this.lstNewReports.Size = new System.Drawing.Size(722, 179);
            this.lstNewReports.SmallImageList = this.imgList;
            this.lstNewReports.TabIndex = 2;
            this.lstNewReports.UseCompatibleStateImageBehavior = false;
            this.lstNewReports.View = System.Windows.Forms.View.List;
            // 
            // colFile
            // 
            this.colFile.Text = "File";
            this.colFile.Width = 257;
            // 
            // colSystemCode
            // 
            this.colSystemCode.Text = "System";
            this.colSystemCode.Width = 64;
            // 
            // colType
            // 
            this.colType.Text = "Type";
            this.colType.Width = 97;
            // 
            // colRevision
            // 
            this.colRevision.Text = "Revision";
            this.colRevision.Width = 72;
            // 
            // colPath
            // 
            this.colPath.Text = "Path";
            // 
            // colRMFolder
            // 
            this.colRMFolder.Text = "Target Folder";
            this.colRMFolder.Width = 78;
            // 
            // colTargetConnection
            // 
            this.colTargetConnection.Text = "Target Connection";
            this.colTargetConnection.Width = 112;
            // 
            // colTemplatePack
            // 
            this.colTemplatePack.Text = "Template Pack";
            // 
            // colTemplatePackDesc
            // 
            this.colTemplatePackDesc.Text = "Template Pack Description";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("Segoe WP", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label2.Location = new System.Drawing.Point(76, 220);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(11, 17);
            this.label2.TabIndex = 42;
            this.label2.Text = "|";
            // 
            // llSelectNone
            // 
            this.llSelectNone.ActiveLinkColor = System.Drawing.Color.Silver;
            this.llSelectNone.AutoSize = true;
            this.llSelectNone.Font = new System.Drawing.Font("Segoe WP", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.llSelectNone.LinkColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(192)))), ((int)(((byte)(192)))));
            this.llSelectNone.Location = new System.Drawing.Point(88, 220);
            this.llSelectNone.Name = "llSelectNone";
            this.llSelectNone.Size = new System.Drawing.Size(78, 17);
            this.llSelectNone.TabIndex = 4;
            this.llSelectNone.TabStop = true;
            this.llSelectNone.Text = "Select None";
            this.toolTipMain.SetToolTip(this.llSelectNone, "Select None");
            this.llSelectNone.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.llSelectNone_LinkClicked);
            // 
            // llSelectAll
            // 
            this.llSelectAll.ActiveLinkColor = System.Drawing.Color.Silver;
            this.llSelectAll.AutoSize = true;
            this.llSelectAll.Font = new System.Drawing.Font("Segoe WP", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.llSelectAll.LinkColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(192)))), ((int)(((byte)(192)))));
            this.llSelectAll.Location = new System.Drawing.Point(15, 220);
            this.llSelectAll.Name = "llSelectAll";
            this.llSelectAll.Size = new System.Drawing.Size(60, 17);
            this.llSelectAll.TabIndex = 3;
            this.llSelectAll.TabStop = true;
            this.llSelectAll.Text = "Select All";
            this.toolTipMain.SetToolTip(this.llSelectAll, "Select All");
            this.llSelectAll.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.llSelectAll_LinkClicked);
            // 
            // btnDetails
            // 
            this.btnDetails.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnDetails.Image = global::DrameTra.ReportDistributor.Properties.Resources.application_view_detail_icon;
            this.btnDetails.Location = new System.Drawing.Point(654, 219);
            this.btnDetails.Name = "btnDetails";
            this.btnDetails.Size = new System.Drawing.Size(40, 40);
            this.btnDetails.TabIndex = 5;
            this.toolTipMain.SetToolTip(this.btnDetails, "List View");
            this.btnDetails.UseVisualStyleBackColor = true;
            this.btnDetails.Click += new System.EventHandler(this.btnDetails_Click);
            // 
            // btnIcons
            // 
            this.btnIcons.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.btnIcons.Image = global::DrameTra.ReportDistributor.Properties.Resources.application_view_icons_icon;
            this.btnIcons.Location = new System.Drawing.Point(698, 219);
            this.btnIcons.Name = "btnIcons";
            this.btnIcons.Size = new System.Drawing.Size(40, 40);
            this.btnIcons.TabIndex = 6;
            this.toolTipMain.SetToolTip(this.btnIcons, "Icon View");
            this.btnIcons.UseVisualStyleBackColor = true;
            this.btnIcons.Click += new System.EventHandler(this.btnIcons_Click);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Segoe WP", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(12, 11);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(176, 19);
            this.label1.TabIndex = 43;
            this.label1.Text = "Select reports to download:";
            // 
            // lblDownloading
            // 
            this.lblDownloading.AutoEllipsis = true;
            this.lblDownloading.Font = new System.Drawing.Font("Segoe WP", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDownloading.Location = new System.Drawing.Point(14, 248);
            this.lblDownloading.Name = "lblDownloading";
            this.lblDownloading.Size = new System.Drawing.Size(604, 19);
            this.lblDownloading.TabIndex = 44;
            this.lblDownloading.Text = "Downloading...";
            this.lblDownloading.Visible = false;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Font = new System.Drawing.Font("Segoe WP", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label3.Location = new System.Drawing.Point(12, 320);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(58, 19);
            this.label3.TabIndex = 45;
            this.label3.Text = "Console";
            // 
            // panelDebug
            // 
            this.panelDebug.Controls.Add(this.lblBaseURI);
            this.panelDebug.Controls.Add(this.btnShowUpdates);
            this.panelDebug.Controls.Add(this.lblRepositoryPath);
            this.panelDebug.Controls.Add(this.txtRepositoryPath);
            this.panelDebug.Controls.Add(this.btnBackupRepository);
            this.panelDebug.Controls.Add(this.btnRestoreRepository);
            this.panelDebug.Controls.Add(this.txtBaseURI);
            this.panelDebug.Controls.Add(this.optDevServer);
            this.panelDebug.Controls.Add(this.optTestServer);
            this.panelDebug.Controls.Add(this.optAzureServer);
            this.panelDebug.Controls.Add(this.optLiveServer);
            this.panelDebug.Enabled = false;
            this.panelDebug.Location = new System.Drawing.Point(12, 436);
            this.panelDebug.Name = "panelDebug";
            this.panelDebug.Size = new System.Drawing.Size(730, 116);
            this.panelDebug.TabIndex = 46;
            // 
            // panelMain
            // 
            this.panelMain.Controls.Add(this.lblDownloading);
            this.panelMain.Controls.Add(this.label1);
            this.panelMain.Controls.Add(this.label2);
            this.panelMain.Controls.Add(this.panelDebug);
            this.panelMain.Controls.Add(this.label3);
            this.panelMain.Controls.Add(this.llSelectNone);
            this.panelMain.Controls.Add(this.llSelectAll);
            this.panelMain.Controls.Add(this.lstNewReports);
            this.panelMain.Controls.Add(this.btnClose);
            this.panelMain.Controls.Add(this.prgSimple);
            this.panelMain.Controls.Add(this.txtEvents);
            this.panelMain.Controls.Add(this.btnImportNew);
            this.panelMain.Controls.Add(this.btnIcons);
            this.panelMain.Controls.Add(this.btnDetails);
            this.panelMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.panelMain.Location = new System.Drawing.Point(0, 0);
            this.panelMain.Name = "panelMain";
            this.panelMain.Size = new System.Drawing.Size(754, 311);
            this.panelMain.TabIndex = 0;
            // 
            // panelWait
            // 
            this.panelWait.BackColor = System.Drawing.Color.DimGray;
            this.panelWait.Controls.Add(this.label4);
            this.panelWait.Controls.Add(this.progressBar1);
            this.panelWait.Location = new System.Drawing.Point(210, 106);
            this.panelWait.Name = "panelWait";
            this.panelWait.Size = new System.Drawing.Size(334, 100);
            this.panelWait.TabIndex = 63;
            this.panelWait.Visible = false;
            // 
            // label4
            // 
            this.label4.AutoEllipsis = true;
            this.label4.Font = new System.Drawing.Font("Segoe WP", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label4.ForeColor = System.Drawing.Color.White;
            this.label4.Location = new System.Drawing.Point(33, 21);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(209, 19);
            this.label4.TabIndex = 61;
            this.label4.Text = "Retrieving Reports...";
            // 
            // progressBar1
            // 
            this.progressBar1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.progressBar1.BackColor = System.Drawing.Color.White;
            this.progressBar1.Location = new System.Drawing.Point(36, 50);
            this.progressBar1.Name = "progressBar1";
            this.progressBar1.Size = new System.Drawing.Size(262, 28);
            this.progressBar1.Style = System.Windows.Forms.ProgressBarStyle.Marquee;
            this.progressBar1.TabIndex = 60;
            // 
            // frmReportUpdate
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.AutoSize = true;
            this.BackColor = System.Drawing.Color.White;
            this.ClientSize = new System.Drawing.Size(754, 311);
            this.Controls.Add(this.panelWait);
            this.Controls.Add(this.panelMain);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MaximumSize = new System.Drawing.Size(1280, 612);
            this.Name = "frmReportUpdate";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Contoso Insight Report Utility";
            this.Load += new System.EventHandler(this.frmReportUpdate_Load);
            this.statusBar.ResumeLayout(false);
            this.statusBar.PerformLayout();
            this.panelDebug.ResumeLayout(false);
            this.panelDebug.PerformLayout();
            this.panelMain.ResumeLayout(false);
            this.panelMain.PerformLayout();
            this.panelWait.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
