/*
 * Detects which supported accounting products are installed on this machine and lets the user pick
 * one whose report repository should be updated. On Load, a fixed list of detectors is run in
 * turn. Detected ones are put into a list box and a parallel list, and every name is echoed to a
 * text box. No detection ends the application, one detection opens the report update screen at
 * once, and several leave this form open for a choice by Select or double-click. LaunchUpdater
 * checks for the repository file, opens the modal update screen and then closes this form.
 */
using System;
using System.Windows.Forms;
using DrameTra.ProductDetection;
using System.Collections.Generic;
using System.Diagnostics;
using DrameTra.ProductDetection.IntegrationSDK;

namespace DrameTra.ReportDistributor
{
    public class frmSageProductDetection : Form
    {
        private System.ComponentModel.IContainer components;
        private Button btnDetectSageProducts;
        private TextBox txtSageProducts;
        private Button btnClose;
        private ListBox lstDetectedProducts;
        private Label label1;

        /// <summary>
        /// Holds only detected products, index-aligned with the items in lstDetectedProducts.
        /// </summary>
        private List<ISIDetect> _detectedProducts = new List<ISIDetect>(); 

        public frmSageProductDetection()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The order of the adds fixes the order of the list box entries, so with exactly one
        /// detection that detector becomes _detectedProducts[0].
        /// </summary>
        private void DetectSIProducts()
        {
            var sageProducts = new List<ISIDetect>();
            // The IntegrationSDK detector is only checked when a debugger is attached.
            if (Debugger.IsAttached)
                sageProducts.Add(new DrameTra.ProductDetection.IntegrationSDK.Detector());
            sageProducts.Add(new DrameTra.ProductDetection.PrisaZo.Detector());
            sageProducts.Add(new SI.Sage100v50Detector.Detector());
            sageProducts.Add(new DrameTra.ProductDetection.Sage50US.Detector());
            sageProducts.Add(new DrameTra.ProductDetection.Ixvafen.Detector());
            sageProducts.Add(new DrameTra.ProductDetection.RalviZo.Detector());
            sageProducts.Add(new DrameTra.ProductDetection.SageX3.Detector());
            sageProducts.Add(new DrameTra.ProductDetection.ElsaRex.Detector());
            sageProducts.Add(new DrameTra.ProductDetection.Sage500.Detector());
            sageProducts.Add(new DrameTra.ProductDetection.Sage50US2017.Detector());
            sageProducts.Add(new DrameTra.ProductDetection.Sage50US2019.Detector());
            sageProducts.Add(new DrameTra.ProductDetection.SyroRia.Detector());
            sageProducts.Add(new DrameTra.ProductDetection.ElsaRexV18.Detector());
            sageProducts.Add(new DrameTra.ProductDetection.ElsaRexV19.Detector());
            sageProducts.Add(new DrameTra.ProductDetection.LorveLin.Detector());

            int detectedCount = 0;
            foreach (var product in sageProducts)
            {
                // Must run before Detected or ProductName is read, since those results come from
                // this call.
                product.RunDetection();
                // Every checked product name is written here, one per line, detected or not.
                txtSageProducts.Text += product.ProductName;
                if (product.Detected)
                {
                    lstDetectedProducts.Items.Add(product.ProductName);
                    // Keep this add paired with the list box add above, in the same order: the
                    // Select button maps the list box's selected index straight into
                    // _detectedProducts.
                    _detectedProducts.Add(product);
                    ++detectedCount;
                }
                // The separator is added after every name, so the text always ends with a newline.
                txtSageProducts.Text += Environment.NewLine;
            }

            // With two or more products no case matches, so the form stays open for the user to
            // pick one.
            switch (detectedCount)
            {
                case 0:
                    // Caught by the Load handler, which shows the error and exits the application.
                    throw new Exception("No DrameTra compatable products detected.");
                case 1:
                    // This runs during Load, so a single product goes to the report update screen
                    // without this form waiting for input.
                    LaunchUpdater(_detectedProducts[0]);
                    break;
            }
        }

        /// <summary>
        /// Exceptions thrown by DetectSIProducts land here, including those from LaunchUpdater in
        /// the single-product case, such as a missing repository file.
        /// </summary>
        private void frmSageProductDetection_Load(object sender, EventArgs e)
        {
            try
            {
                DetectSIProducts();
            }
            catch (Exception exception)
            {
                ErrorHandler.Show(exception);
                // Exit ends the message loop instead of leaving an empty selection form open.
                Application.Exit();
            }
        }

        private void btnDetectSageProducts_Click(object sender, EventArgs e)
        {
            try
            {
                // Exactly one product must be selected before launching.
                if (lstDetectedProducts.SelectedItems.Count != 1)
                {
                    MessageBox.Show("Please select a DrameTra product to update.", "Select Product",
                        MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    return;
                }
                if (lstDetectedProducts.SelectedItems.Count == 1)
                {
                    // With exactly one selection this loop body runs once. The index comes back as
                    // object and is cast before it is used.
                    foreach (var indexSelected in lstDetectedProducts.SelectedIndices)
                    {
                        // Valid only because _detectedProducts and the list box were filled
                        // together in DetectSIProducts. Neither list is changed anywhere else.
                        LaunchUpdater(_detectedProducts[(int)indexSelected]);
                    }
                }
            }
            catch (Exception exception)
            {
                ErrorHandler.Show(exception);
            }
        }

        /// <summary>
        /// Sets up the repository folder when needed, checks that it holds the repository file and
        /// only then opens the report update screen. Any failure is thrown to the caller.
        /// </summary>
        private void LaunchUpdater(ISIDetect detectedProduct)
        {
            if (detectedProduct.RequiresManualRepositoryIdentification)
            {
                MessageBox.Show(
                    String.Format(
                        "{0} has been detected but it is not possible to automatically detect where the SI Repository folder (containing the file named evdavia.svd) is located. You will need to manually browse for the folder.",
                        detectedProduct.ProductName), "SI Repository will need to be specified", MessageBoxButtons.OK,
                    MessageBoxIcon.Information);
                // Locate returns the chosen folder. Cancelled must be checked afterwards, because
                // repo is meaningless when the browse was cancelled.
                var fbd = new UserRepositoryLocator();
                var repo = fbd.Locate();
                if (!fbd.Cancelled)
                {
                    // This must happen before the file check below, which reads RepositoryFolder.
                    detectedProduct.SetRepositoryManually(repo);
                }
                else
                {
                    // Cancelling the folder browse closes this form without raising an error.
                    Close();
                    return;
                }
            }
            // The path is built by plain concatenation. For example, a folder of C:\Repo is
            // checked as C:\Repo\evdavia.svd.
            if (System.IO.File.Exists(detectedProduct.RepositoryFolder + "\\evdavia.svd"))
            {
                // Hidden while the modal report update screen is open, then closed once it
                // returns.
                Hide();
                using (var frmReportUpdate = new frmReportUpdate(detectedProduct))
                    frmReportUpdate.ShowDialog();
                // Reached only after the modal update screen has closed, so this form never
                // reappears.
                Close();
            }
            else
            {
                // From Load this ends the application; from the Select button the error is shown
                // and this form stays open.
                throw new Exception("The SI repository file evdavia.svd does not exist in the folder " + detectedProduct.RepositoryFolder);
            }
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            Close();
        }

        /// <summary>
        /// A double-click with no item under the pointer leaves the selection count at zero, and
        /// nothing happens.
        /// </summary>
        private void lstDetectedProducts_MouseDoubleClick(object sender, MouseEventArgs e)
        {
            // Goes through the Select button handler so the same selection check and error
            // handling apply.
            if (lstDetectedProducts.SelectedItems.Count > 0)
            {
                btnDetectSageProducts_Click(this, new EventArgs());
            }
        }

        /// <summary>
        /// Releases components only when called from Dispose(), not from the finalizer path, and
        /// then lets the base Form release its controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Wires the button captioned Select to btnDetectSageProducts_Click and attaches the Load
        /// handler, so detection starts when the form first loads.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmSageProductDetection));
            this.btnDetectSageProducts = new System.Windows.Forms.Button();
            this.txtSageProducts = new System.Windows.Forms.TextBox();
            this.btnClose = new System.Windows.Forms.Button();
            this.lstDetectedProducts = new System.Windows.Forms.ListBox();
            this.label1 = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // btnDetectSageProducts
            // 
            this.btnDetectSageProducts.Font = new System.Drawing.Font("Segoe WP", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnDetectSageProducts.Location = new System.Drawing.Point(30, 170);
            this.btnDetectSageProducts.Name = "btnDetectSageProducts";
            this.btnDetectSageProducts.Size = new System.Drawing.Size(110, 29);
            this.btnDetectSageProducts.TabIndex = 0;
            this.btnDetectSageProducts.Text = "Select";
            this.btnDetectSageProducts.UseVisualStyleBackColor = true;
            this.btnDetectSageProducts.Click += new System.EventHandler(this.btnDetectSageProducts_Click);
            // 
            // txtSageProducts
            // 
            this.txtSageProducts.Location = new System.Drawing.Point(12, 368);
            this.txtSageProducts.Multiline = true;
            this.txtSageProducts.Name = "txtSageProducts";
            this.txtSageProducts.Size = new System.Drawing.Size(233, 83);
            this.txtSageProducts.TabIndex = 1;
            this.txtSageProducts.TabStop = false;
            // 
            // btnClose
            // 
            this.btnClose.Font = new System.Drawing.Font("Segoe WP", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnClose.Location = new System.Drawing.Point(163, 170);
            this.btnClose.Name = "btnClose";
            this.btnClose.Size = new System.Drawing.Size(110, 29);
            this.btnClose.TabIndex = 1;
            this.btnClose.Text = "Close";
            this.btnClose.UseVisualStyleBackColor = true;
            this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
            // 
            // lstDetectedProducts
            // 
            this.lstDetectedProducts.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lstDetectedProducts.FormattingEnabled = true;
            this.lstDetectedProducts.Location = new System.Drawing.Point(13, 33);
            this.lstDetectedProducts.Name = "lstDetectedProducts";
            this.lstDetectedProducts.Size = new System.Drawing.Size(276, 121);
            this.lstDetectedProducts.TabIndex = 2;
            this.lstDetectedProducts.MouseDoubleClick += new System.Windows.Forms.MouseEventHandler(this.lstDetectedProducts_MouseDoubleClick);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Segoe WP", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(9, 9);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(110, 19);
            this.label1.TabIndex = 5;
            this.label1.Text = "Select a Product:";
            // 
            // frmSageProductDetection
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(96F, 96F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi;
            this.ClientSize = new System.Drawing.Size(308, 215);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.lstDetectedProducts);
            this.Controls.Add(this.btnClose);
            this.Controls.Add(this.txtSageProducts);
            this.Controls.Add(this.btnDetectSageProducts);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.Name = "frmSageProductDetection";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Multiple Products";
            this.Load += new System.EventHandler(this.frmSageProductDetection_Load);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
