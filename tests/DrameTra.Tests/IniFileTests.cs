/*
 * Runs one test against the IniFile class copied into five assemblies. Each copy is reached
 * through an extern alias and created with Activator and dynamic, because every copy is a separate
 * type.
 */
extern alias RalviZo;
extern alias Sage100;
extern alias ElsaRex;
extern alias SyroRia;
extern alias ElsaRexV18;
using System;
using System.Collections.Generic;
using System.IO;
using Xunit;

namespace DrameTra.Tests
{
    public class IniFileTests
    {
        /// <summary>Every shipped copy of Ini.IniFile.</summary>
        public static IEnumerable<object[]> Copies()
        {
            yield return new object[] { typeof(RalviZo::Ini.IniFile) };
            yield return new object[] { typeof(Sage100::Ini.IniFile) };
            yield return new object[] { typeof(ElsaRex::Ini.IniFile) };
            yield return new object[] { typeof(SyroRia::Ini.IniFile) };
            yield return new object[] { typeof(ElsaRexV18::Ini.IniFile) };
        }

        [Theory]
        [MemberData(nameof(Copies))]
        public void ReadsWritesAndCreates(Type iniFile)
        {
            using (var m = new Machine())
            {
                string path = Path.Combine(m.Folder(), "settings.ini");
                // Activator wraps constructor exceptions in TargetInvocationException. The
                // one-argument and two-argument constructors both refuse a missing file; only the
                // three-argument form with true creates it.
                var missing = Assert.Throws<System.Reflection.TargetInvocationException>(() => Activator.CreateInstance(iniFile, path));
                Assert.Equal(path + " does not exist", missing.InnerException.Message);
                Assert.Throws<System.Reflection.TargetInvocationException>(() => Activator.CreateInstance(iniFile, path, false));

                dynamic ini = Activator.CreateInstance(iniFile, path, false, true);
                Assert.True(File.Exists(path));
                ini.IniWriteValue("Repository", "Path", @"C:\Reports");
                ini.IniWriteValue("Limits", "Count", "12");
                // Section and key names are matched without regard to case, so this write replaces
                // the value written two lines above.
                ini.IniWriteValue("repository", "PATH", @"D:\Reports");

                dynamic reread = Activator.CreateInstance(iniFile, path);
                Assert.Equal(@"D:\Reports", reread.IniReadValue("REPOSITORY", "path"));
                Assert.Equal("", reread.IniReadValue("Repository", "Missing"));
                // IniReadNumber gives 0 for a missing key and handles values beyond the 16-bit
                // range, such as 40000.
                Assert.Equal(12, reread.IniReadNumber("Limits", "Count"));
                Assert.Equal(0, reread.IniReadNumber("Limits", "Missing"));

                reread.IniWriteValue("Limits", "Count", "40000");
                Assert.Equal(40000, reread.IniReadNumber("Limits", "Count"));
                reread.IniWriteValue("Limits", "Count", new string('7', 300));
                // A 300-character value reads back as only 254 characters.
                Assert.Equal(254, ((string)reread.IniReadValue("Limits", "Count")).Length);
            }
        }
    }
}
