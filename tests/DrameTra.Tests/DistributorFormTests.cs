/*
 * Exercises the product detection form and the report update form by calling their private
 * handlers and reading their private controls through reflection. Machine supplies the registry
 * keys and config files that decide which detectors report a product. A timer closes any dialog a
 * handler opens, so the call can return.
 */
using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using DrameTra.ProductDetection;
using DrameTra.ReportDistributor;
using Microsoft.Win32;
using Xunit;

namespace DrameTra.Tests
{
    /// <summary>
    /// The distributor's two screens, driven through their own handlers; message boxes and the
    /// folder browse are dismissed as a user would cancel them.
    /// </summary>
    public class DistributorFormTests
    {
        /// <summary>
        /// Looks up a non-public instance method by name and invokes it; a misspelled name gives a
        /// NullReferenceException here. The reflection wrapper exception is unwrapped so that
        /// Assert.Throws&lt;Exception&gt; sees the handler's own exception, which must be exactly
        /// Exception.
        /// </summary>
        static object Call(object target, string method, params object[] args)
        {
            try
            {
                return target.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance).Invoke(target, args);
            }
            catch (TargetInvocationException e)
            {
                throw e.InnerException;
            }
        }

        /// <summary>
        /// Reads a non-public instance field, such as a designer-created control, and casts it to
        /// the expected type.
        /// </summary>
        static T Field<T>(object target, string name) =>
            (T)target.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(target);

        /// <summary>Closes every dialog that opens over the given form, as Cancel would.</summary>
        static Timer DismissDialogs(Form owner)
        {
            // A Windows Forms timer ticks through the message loop, which keeps running inside a
            // modal dialog, so every 300 ms it closes each open form other than the owner. The
            // list is copied first because closing a form changes Application.OpenForms. The
            // caller disposes the returned timer to stop it.
            var timer = new Timer { Interval = 300 };
            timer.Tick += (s, e) =>
            {
                foreach (Form f in Application.OpenForms.Cast<Form>().Where(f => f != owner).ToList()) f.Close();
            };
            timer.Start();
            return timer;
        }

        /// <summary>
        /// Returns fixed answers to the forms; RepositoryFolder starts empty so a test can tell
        /// whether a handler assigned it.
        /// </summary>
        class ManualProduct : ISIDetect
        {
            public string ProductName => "Manual";
            public bool Detected => true;
            public string RepositoryFolder { get; set; } = "";
            public int ProductId => 1;
            public bool RequiresManualRepositoryIdentification { get; set; }
            public string Code => "MANUAL";
            public void RunDetection() { }
            public void SetRepositoryManually(string Folder) => RepositoryFolder = Folder;
        }

        [Fact]
        public void DetectionListsTheDetectedProductsOfAllDetectors()
        {
            using (var m = new Machine())
            using (var form = new frmSageProductDetection())
            {
                // With nothing set up the handler throws, but only after it has written every
                // product it checks into the text box, one per non-empty line; the test expects 13
                // of them.
                Assert.Equal("No DrameTra compatable products detected.", Assert.Throws<Exception>(() => Call(form, "DetectSIProducts")).Message);
                var checkedNames = Field<TextBox>(form, "txtSageProducts").Lines.Where(l => l.Length > 0).ToList();
                Assert.Equal(13, checkedNames.Count);
                Assert.Contains("Sage 500", checkedNames);
                Assert.Contains("ElsaRex Partner V19", checkedNames);

                // Creating these two keys makes two manual-repository detectors report, and the
                // list shows their names in this order.
                m.Key(Registry.CurrentUser, @"Software\Softline\Evolution").Close();
                m.Key(Registry.CurrentUser, @"Software\Sage\Evolution").Close();
                Call(form, "DetectSIProducts");
                Assert.Equal(new object[] { "PrisaZo", "Sage 50 Version 8" }, Field<ListBox>(form, "lstDetectedProducts").Items.Cast<object>());
            }
        }

        [Fact]
        public void OneDetectedProductGoesStraightToItsRepository()
        {
            using (var m = new Machine())
            using (var form = new frmSageProductDetection())
            {
                string repo = m.Folder();
                m.Folder(Machine.CommonAppData + "/SageEvdavia");
                m.File(Machine.CommonAppData + "/SageEvdavia/DrameTraReporting/Config.ini", "[Repository]\nPath=" + repo + "\n");
                // When exactly one product is found, the form opens its repository at once; here
                // that fails because the configured folder holds no repository file.
                var ex = Assert.Throws<Exception>(() => Call(form, "DetectSIProducts"));
                Assert.Equal("The SI repository file evdavia.svd does not exist in the folder " + repo, ex.Message);
            }
        }

        [Fact]
        public void CancellingTheFolderBrowseLeavesTheProductUnset()
        {
            using (var form = new frmSageProductDetection())
            {
                // A product that needs a hand-set folder makes the handler open the folder browse,
                // and cancelling it must leave RepositoryFolder untouched.
                var product = new ManualProduct { RequiresManualRepositoryIdentification = true };
                using (DismissDialogs(form))
                    Call(form, "LaunchUpdater", product);
                Assert.Equal("", product.RepositoryFolder);
            }
        }

        [Fact]
        public void UpdateScreenShowsTheProductAndSwitchesViewSelectionAndServer()
        {
            using (var m = new Machine())
            {
                var product = new ManualProduct { RepositoryFolder = m.Folder() };
                using (var form = new frmReportUpdate(product))
                {
                    Assert.EndsWith(" for Manual", form.Text);
                    Assert.Equal(product.RepositoryFolder, Field<TextBox>(form, "txtRepositoryPath").Text);

                    // One instruction is added per action, and only the import-new one comes out
                    // checked. Each Name is set to its action's name, so the first column reads
                    // the same either way.
                    foreach (var action in new[] { eReportUpdateAction.eImportNew, eReportUpdateAction.eNoActionRequired })
                    {
                        var file = new ImportFileFromWebAPI("") { ID = "1", Name = action.ToString(), TargetFolder = "Sales", TargetConnection = "Live", FilePath = "WEB:1" };
                        Call(form, "AddImportInstructionToListview", new ReportUpdateInstruction(file, action, "Sales", "Live", "Pack", "Pack description"));
                    }
                    var list = Field<ListView>(form, "lstNewReports");
                    Assert.Equal(new[] { true, false }, list.Items.Cast<ListViewItem>().Select(i => i.Checked));
                    // After the first column come two empty columns, then "0", the file path, the
                    // target folder, the connection, the pack name and the pack description; null
                    // sub-item text is read as empty.
                    Assert.Equal(new[] { "eImportNew", "", "", "0", "WEB:1", "Sales", "Live", "Pack", "Pack description" }, list.Items[0].SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text ?? ""));

                    // These link and button handlers ignore their sender and event arguments, so
                    // null is passed for both.
                    Call(form, "llSelectAll_LinkClicked", null, null);
                    Assert.True(list.Items.Cast<ListViewItem>().All(i => i.Checked));
                    Call(form, "llSelectNone_LinkClicked", null, null);
                    Assert.True(list.Items.Cast<ListViewItem>().All(i => !i.Checked));
                    Call(form, "btnDetails_Click", null, null);
                    // The details button switches the list to List view, not Details view.
                    Assert.Equal(View.List, list.View);
                    Call(form, "btnIcons_Click", null, null);
                    Assert.Equal(View.LargeIcon, list.View);

                    var baseUri = Field<TextBox>(form, "txtBaseURI");
                    // Setting Checked raises the radio button's change handler, which rewrites the
                    // base URI box for the chosen server.
                    Field<RadioButton>(form, "optDevServer").Checked = true;
                    Assert.Equal("https://localhost:44300/api", baseUri.Text);
                    Field<RadioButton>(form, "optAzureServer").Checked = true;
                    Assert.Equal("http://templatestore.example/api", baseUri.Text);
                }
            }
        }
    }
}
