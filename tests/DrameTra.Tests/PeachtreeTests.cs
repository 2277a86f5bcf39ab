/*
 * Writes product ini files into a folder under CommonAppData and checks how the scanner picks,
 * caches and reads them. It also checks how the year-specific detectors find their repository
 * below the ini's data path. xUnit builds a new instance per test, so each test gets its own
 * Machine. The scanner's static cache is reset both before and after a test, so no scan carries
 * over to the next.
 */
using System;
using System.IO;
using System.Linq;
using DrameTra.ProductDetection;
using Sage.Sage50US2019.Discovery;
using Xunit;

namespace DrameTra.Tests
{
    public class PeachtreeTests : IDisposable
    {
        readonly Machine _m = new Machine();
        readonly string _iniFolder;

        public PeachtreeTests()
        {
            // Only the parent folder is created and tracked; the ini folder is made by the first
            // File call and is removed with its parent.
            _iniFolder = _m.Folder(Machine.CommonAppData + "/Sage") + "/PeachTree";
            DetectSage50.ResetIniInfo();
        }

        public void Dispose()
        {
            // The cache is reset before the files are deleted, so no later test sees this test's
            // scan.
            DetectSage50.ResetIniInfo();
            _m.Dispose();
        }

        /// <summary>Writes a Peachtree ini as an installation leaves it, with its program folder.</summary>
        public static string WriteIni(Machine m, string iniFolder, string name, string year, string dataPath)
        {
            string program = m.Folder();
            m.File(program + "/Peachw.exe");
            return m.File(iniFolder + "/" + name,
                "[INSTALL]\nPROGRAMPATH=" + program + "\nRELEASEYEAR=" + year + "\nVERSION=PCW\nPROGRAMGROUP=Programs\\Sage 50\n" +
                "[LIB]\nDATAPATH=" + dataPath + "\n");
        }

        [Fact]
        public void NewestSupportedIniGivesTheDataPath()
        {
            // Of these four files only the 2018 and 2019 ones are listed, so both the 2014 ini and
            // the ini with an empty year are left out.
            WriteIni(_m, _iniFolder, "Peachtree260.ini", "2018", "/data/2018");
            WriteIni(_m, _iniFolder, "Peachtree270.ini", "2019", "/data/2019");
            WriteIni(_m, _iniFolder, "Peachtree280.ini", "2014", "/data/2014");
            WriteIni(_m, _iniFolder, "Peachtree250.ini", "", "/data/none");

            var detect = new DetectSage50();
            Assert.Equal(new[] { "2018", "2019" }, detect.PeachtreeIniInfoList.Select(i => i.ReleaseYear).OrderBy(y => y));
            Assert.Equal("27", detect.GetNewestPeachtreeIni().MajorVersion);
            Assert.Equal("/data/2019", detect.GetNewestIniDataPath());
            Assert.True(new Discovery().IsBackOfficeInstalled());
        }

        [Fact]
        public void IniFieldsAreReadFromTheFile()
        {
            // The long product name is not in the file but is expected for the PCW short name,
            // ProgramGroup loses its leading Programs part, and LocalDataPath stays null because
            // the file has no such entry.
            var info = new PeachtreeIniInfo(WriteIni(_m, _iniFolder, "Peachtree270.ini", "2019", "/data/2019"));
            Assert.Equal("2019", info.ReleaseYear);
            Assert.Equal("PCW", info.ProductShortName);
            Assert.Equal("Sage 50 Complete Accounting", info.ProductLongName);
            Assert.Equal("Sage 50", info.ProgramGroup);
            Assert.Null(info.LocalDataPath);
        }

        [Fact]
        public void ScanIsCachedUntilReset()
        {
            var detect = new DetectSage50();
            Assert.Null(detect.GetNewestPeachtreeIni());
            Assert.Equal(string.Empty, detect.GetNewestIniDataPath());
            Assert.False(new Discovery().IsBackOfficeInstalled());

            // A file written after the first scan stays unseen, even through the same instance,
            // until ResetIniInfo clears the cache.
            WriteIni(_m, _iniFolder, "Peachtree270.ini", "2019", "/data/2019");
            Assert.Empty(detect.PeachtreeIniInfoList);
            DetectSage50.ResetIniInfo();
            Assert.Single(detect.PeachtreeIniInfoList);
        }

        [Fact]
        public void Sage50Us2019FindsTheRepositoryBelowTheDataPath()
        {
            string data = _m.Folder();
            WriteIni(_m, _iniFolder, "Peachtree270.ini", "2019", data);
            // With ThrowExceptionsOnNonDetection set, a missing repository file throws instead of
            // only leaving Detected false; the same instance succeeds once the file exists.
            var d = new DrameTra.ProductDetection.Sage50US2019.Detector { ThrowExceptionsOnNonDetection = true };
            Assert.Throws<Exception>(() => d.RunDetection());

            _m.File(data + "/Busint/PCW/evdavia.svd");
            d.RunDetection();
            Assert.True(d.Detected);
            // The folder is built with backslashes and a trailing one, so the repository file name
            // can be appended directly.
            Assert.Equal(data + @"\Busint\PCW\", d.RepositoryFolder);
            Assert.True(File.Exists(d.RepositoryFolder + "evdavia.svd"));
        }
    
        [Fact]
        public void Sage50Us2017TakesTheIniOf2017()
        {
            string data = _m.Folder();
            _m.File(data + "/Busint/PCW/evdavia.svd");
            WriteIni(_m, _iniFolder, "Peachtree270.ini", "2019", data);
            ISIDetect d = new DrameTra.ProductDetection.Sage50US2017.Detector();
            d.RunDetection();
            // A repository under a 2019 data path does not count for this detector; it succeeds
            // only once an ini with release year 2017 exists and the cache has been reset.
            Assert.False(d.Detected);

            string data2017 = _m.Folder();
            _m.File(data2017 + "/Busint/PCW/evdavia.svd");
            WriteIni(_m, _iniFolder, "Peachtree240.ini", "2017", data2017);
            DetectSage50.ResetIniInfo();
            d.RunDetection();
            Assert.True(d.Detected);
            Assert.Equal(data2017 + @"\Busint\PCW\", d.RepositoryFolder);
            Assert.Equal("SG50US2017", d.Code);
            Assert.Equal("Sage 50 US 2017", d.ProductName);
        }

        [Fact]
        public void Sage50UsIsDetectedByAnyIniAndNamedByHand()
        {
            ISIDetect d = new DrameTra.ProductDetection.Sage50US.Detector();
            d.RunDetection();
            Assert.False(d.Detected);

            WriteIni(_m, _iniFolder, "Peachtree270.ini", "2019", "/data/2019");
            DetectSage50.ResetIniInfo();
            // Detected is read without calling RunDetection, so this detector checks the freshly
            // reset scan when asked. Any listed ini is enough, and the folder must still be set by
            // hand.
            Assert.True(d.Detected);
            Assert.True(d.RequiresManualRepositoryIdentification);
            d.SetRepositoryManually("/repo");
            Assert.Equal("/repo", d.RepositoryFolder);
            Assert.Equal("SG50US", d.Code);
        }
    }
}
