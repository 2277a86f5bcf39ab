/*
 * Runs each detector in this file, paired with the settings class from its own assembly, against
 * the server-folder environment variable, then reads that class's static properties through
 * reflection. One assembly also holds a second detector that shares the same settings class; it is
 * checked with its own code and name.
 */
extern alias ElsaRex;
extern alias SyroRia;
extern alias ElsaRexV18;
using System;
using System.Collections.Generic;
using DrameTra.ProductDetection;
using Xunit;

namespace DrameTra.Tests
{
    /// <summary>
    /// The ElsaRex detectors, each with its own PastelBICSettings, through PastelBICHelper and the
    /// accounting program's COM server stand-in.
    /// </summary>
    public class PastelTests
    {
        /// <summary>
        /// Each row gives the detector, its settings class, the expected code and an optional
        /// sibling detector from the same assembly.
        /// </summary>
        public static IEnumerable<object[]> Detectors()
        {
            yield return new object[] { typeof(ElsaRex::DrameTra.ProductDetection.ElsaRex.Detector), typeof(ElsaRex::ElsaRex.BIC.Bridge.PastelBICSettings), "PASPRTV14", null };
            yield return new object[] { typeof(SyroRia::DrameTra.ProductDetection.SyroRia.Detector), typeof(SyroRia::ElsaRex.BIC.Bridge.PastelBICSettings), "PASPRTV17", null };
            yield return new object[] { typeof(ElsaRexV18::DrameTra.ProductDetection.ElsaRexV18.Detector), typeof(ElsaRexV18::ElsaRex.BIC.Bridge.PastelBICSettings), "PASPRTV18", typeof(ElsaRexV18::DrameTra.ProductDetection.ElsaRexV19.Detector) };
        }

        /// <summary>
        /// Reads a public static property of the settings class by name.
        /// </summary>
        static object Setting(Type settings, string name) => settings.GetProperty(name).GetValue(null);

        [Theory]
        [MemberData(nameof(Detectors))]
        public void DetectsThroughTheBicServerAndCachesItsAnswers(Type detector, Type settings, string code, Type sameSettingsDetector)
        {
            using (var m = new Machine())
            {
                string folder = m.Folder();
                // The variable is cleared so neither detector finds a server folder; the sibling
                // also runs here so that its first answer is negative too.
                Environment.SetEnvironmentVariable("PASTEL_BIC_SERVER_FOLDER", null);
                var d = (ISIDetect)Activator.CreateInstance(detector);
                var sibling = sameSettingsDetector == null ? null : (ISIDetect)Activator.CreateInstance(sameSettingsDetector);
                d.RunDetection();
                sibling?.RunDetection();
                Assert.False(d.Detected);
                Assert.False(sibling?.Detected ?? false);
                Assert.Null(d.RepositoryFolder);
                Assert.False((bool)Setting(settings, "IsPastelInstalled"));

                // Pointing the variable at a folder makes the same detector instance succeed on
                // its next run, with that folder as its repository.
                Environment.SetEnvironmentVariable("PASTEL_BIC_SERVER_FOLDER", folder);
                d.RunDetection();
                Assert.True(d.Detected);
                Assert.Equal(folder, d.RepositoryFolder);
                Assert.Equal(code, d.Code);
                if (sibling != null)
                {
                    sibling.RunDetection();
                    Assert.True(sibling.Detected);
                    Assert.Equal(folder, sibling.RepositoryFolder);
                    Assert.Equal("PASPRTV19", sibling.Code);
                    Assert.Equal("ElsaRex Partner V19", sibling.ProductName);
                }
                Assert.False(d.RequiresManualRepositoryIdentification);
                Assert.False((bool)Setting(settings, "BICStandardRegistered"));
                Assert.False((bool)Setting(settings, "BICAdvancedRegistered"));

                // After a successful detection, both the settings and the detector keep the folder
                // even once the variable is cleared again.
                Environment.SetEnvironmentVariable("PASTEL_BIC_SERVER_FOLDER", null);
                Assert.Equal(folder, Setting(settings, "Repository"));
                Assert.Equal(folder, d.RepositoryFolder);
            }
        }

        [Theory]
        [InlineData(typeof(ElsaRex::ElsaRex.BIC.Bridge.PastelBICSettings))]
        [InlineData(typeof(SyroRia::ElsaRex.BIC.Bridge.PastelBICSettings))]
        [InlineData(typeof(ElsaRexV18::ElsaRex.BIC.Bridge.PastelBICSettings))]
        public void ExecutableChecksLookBesideTheAssemblyAndRootIsAdministrator(Type settings)
        {
            // No program executables lie beside the test assembly, the executing path comes back
            // as a file: URI rather than a plain path, and the administrator check is expected to
            // pass where the tests run.
            Assert.False((bool)settings.GetMethod("PastelXPressEXEExists").Invoke(null, null));
            Assert.False((bool)settings.GetMethod("PastelPartnerEXEExists").Invoke(null, null));
            Assert.StartsWith("file:", (string)settings.GetMethod("getExecutingPath").Invoke(null, null));
            Assert.True((bool)settings.GetMethod("IsUserInBuiltInAdministratorRole").Invoke(null, null));
        }
    }
}
