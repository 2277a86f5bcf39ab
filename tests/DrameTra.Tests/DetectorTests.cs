/*
 * Runs product detectors against real registry keys and folders built by Machine, then checks
 * Detected, RepositoryFolder, Code and ProductName. The extern aliases choose between assemblies
 * that define the same namespaces and types. Several tests reuse or recreate a detector to show
 * which state survives a second RunDetection or SetRepositoryManually call.
 */
extern alias RalviZo;
extern alias Sage100;
using System;
using System.IO;
using DrameTra.ProductDetection;
using Microsoft.Win32;
using Sage.Sage50US2019.Discovery;
using Xunit;

namespace DrameTra.Tests
{
    public class DetectorTests
    {
        [Fact]
        public void IntegrationSdkIsAlwaysThereAndTakesNoManualFolder()
        {
            // Needs no setup: the detector reports itself found, with a repository under the
            // user's local application data folder that ends in a backslash, and it refuses a
            // hand-set folder with NotSupportedException.
            ISIDetect d = new DrameTra.ProductDetection.IntegrationSDK.Detector();
            d.RunDetection();
            Assert.True(d.Detected);
            Assert.Equal("SISDK76", d.Code);
            Assert.StartsWith(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), d.RepositoryFolder);
            Assert.EndsWith("SampleBIMetadata\\", d.RepositoryFolder);
            Assert.Throws<NotSupportedException>(() => d.SetRepositoryManually("x"));
        }

        [Theory]
        [InlineData(typeof(DrameTra.ProductDetection.LorveLin.Detector), @"Software\Sage\Evolution", "PASEVO50V8")]
        [InlineData(typeof(DrameTra.ProductDetection.PrisaZo.Detector), @"Software\Softline\Evolution", "PASEVO")]
        public void ManualRepositoryProductsFollowTheirRegistryKey(Type detector, string key, string code)
        {
            using (var m = new Machine())
            {
                var d = (ISIDetect)Activator.CreateInstance(detector);
                // The key is removed first in case it already exists on the machine. A fresh
                // detector must then report nothing until a folder is set by hand, and that alone
                // makes Detected true.
                Machine.RemoveKey(Registry.CurrentUser, key);
                Assert.False(d.Detected);
                d.SetRepositoryManually("/repo");
                Assert.True(d.Detected);
                Assert.Equal("/repo", d.RepositoryFolder);

                // The key only has to exist, so its handle is closed at once. A new detector is
                // used so the folder set by hand above does not count.
                m.Key(Registry.CurrentUser, key).Close();
                d = (ISIDetect)Activator.CreateInstance(detector);
                d.RunDetection();
                Assert.True(d.Detected);
                Assert.True(d.RequiresManualRepositoryIdentification);
                Assert.Equal(code, d.Code);
            }
        }

        [Fact]
        public void RalviZoReadsTheRepositoryFromTheSettingsIni()
        {
            using (var m = new Machine())
            {
                // Machine.Folder deletes an existing folder before recreating it, so these
                // CommonAppData folders start empty and are removed on dispose, together with the
                // files written inside them.
                string settings = m.Folder(Machine.CommonAppData + "/SageEvdavia");
                string repo = m.Folder();
                var d = new RalviZo::DrameTra.ProductDetection.RalviZo.Detector();
                d.RunDetection();
                Assert.False(d.Detected);
                Assert.Null(d.RepositoryFolder);

                m.File(settings + "/DrameTraReporting/Config.ini", "[Repository]\nPath=" + repo + "\n");
                // Detection needs both the settings ini naming an existing folder and this
                // registry value; the value written here leads to the code and name asserted
                // below.
                m.Key(Registry.LocalMachine, @"Software\Sage\RalviZoIntelligence").SetValue("SelectedLocation", "2");
                d.RunDetection();
                Assert.True(d.Detected);
                Assert.Equal(repo, d.RepositoryFolder);
                Assert.Equal("S100CONCND", d.Code);
                Assert.Contains("Canadian", d.ProductName);

                // A path that does not exist makes detection fail even though the ini itself is
                // readable.
                m.File(settings + "/DrameTraReporting/Config.ini", "[Repository]\nPath=" + repo + "/gone\n");
                d = new RalviZo::DrameTra.ProductDetection.RalviZo.Detector();
                d.RunDetection();
                Assert.False(d.Detected);
            }
        }

        [Fact]
        public void Sage100ReadsConfigIniAndNamesTheVersion()
        {
            using (var m = new Machine())
            {
                string sage = m.Folder(Machine.CommonAppData + "/Sage Software");
                string repo = m.Folder();
                string ini = m.File(sage + "/SageMASIntelligence52/config.ini", "[Repository]\nPath=" + repo + "\n");
                m.Key(Registry.CurrentUser, @"Software\Sage Software\MAS 90 Business Desktop\Settings").SetValue("Version", "5.40.1");

                var missingSvd = new Sage100::SI.Sage100v50Detector.Detector();
                // Without the repository file in the configured folder, RunDetection throws a
                // plain Exception, yet setting the folder by hand still works afterwards.
                Assert.Throws<Exception>(() => missingSvd.RunDetection());
                Assert.False(missingSvd.Detected);
                missingSvd.SetRepositoryManually("/manual");
                Assert.Equal("/manual", missingSvd.RepositoryFolder);

                m.File(repo + "/evdavia.svd");
                var d = new Sage100::SI.Sage100v50Detector.Detector();
                d.RunDetection();
                Assert.True(d.Detected);
                Assert.Equal(repo, d.RepositoryFolder);
                Assert.Equal("Sage 100 ERP 2017", d.ProductName);
                d.SetRepositoryManually("/other");
                Assert.Equal("/other", d.RepositoryFolder);
            }
        }
    
        /// <summary>
        /// The same detector instance runs twice: the first run finds nothing and the second picks
        /// up the config.ini written in between, so each run reads the files again.
        /// </summary>
        [Theory]
        [InlineData(typeof(Sage100::DrameTra.ProductDetection.Sage500.Detector), "/Sage Software/Sage500Intelligence", "SAGE500", "Sage 500")]
        [InlineData(typeof(Sage100::DrameTra.ProductDetection.SageX3.Detector), "/Sage/SageX3Intelligence", "SAGEX3", "Sage X3")]
        public void ConfigIniProductsReadTheirOwnFolder(Type detector, string folder, string code, string name)
        {
            using (var m = new Machine())
            {
                var d = (ISIDetect)Activator.CreateInstance(detector);
                d.RunDetection();
                Assert.False(d.Detected);

                string repo = m.Folder();
                m.File(repo + "/evdavia.svd");
                // Creating the product folder through Folder registers it for cleanup; File alone
                // would create it but leave it behind.
                m.Folder(Machine.CommonAppData + folder);
                m.File(Machine.CommonAppData + folder + "/config.ini", "[Repository]\nPath=" + repo + "\n");
                d.RunDetection();
                Assert.True(d.Detected);
                Assert.Equal(repo, d.RepositoryFolder);
                Assert.Equal(code, d.Code);
                Assert.Equal(name, d.ProductName);
            }
        }
    }
}
