/*
 * Reads one Peachtree ini file into properties that are set only in the constructor. Paths,
 * program group, release year and product short name come from the ini's INSTALL and LIB keys,
 * each read into a 2048-character buffer. The major version comes from the file name, and the
 * minor and service-release numbers come from the file version of Peachw.exe in the program
 * folder. The long name comes from the Description attribute of the Sage50Flavor member that the
 * short name names. A key with no value leaves its property null, except ReleaseYear, which
 * becomes empty.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;

namespace Sage.Sage50US2019.Discovery
{
    public class PeachtreeIniInfo
    {
        public PeachtreeIniInfo(string pathname)
        {
            const string SAGE50_EXECUTABLE = "Peachw.exe";

            PathName = pathname;

            // Takes the first two digits of the digit run just before .INI, so PEACHTREE260.INI
            // gives 26. A name with fewer than two digits there gives an empty string.
            MajorVersion = Regex.Match(pathname.ToUpperInvariant(), @"(\d{2})\d*\.INI$").Groups[1].Value;

            StringBuilder sb = new StringBuilder(2048);
            // A zero length is treated as no value, so a missing or empty key leaves the property
            // null rather than set to an empty path.
            int resultLen = Win32.GetPrivateProfileString("INSTALL", "PROGRAMPATH", string.Empty, sb, 2048, pathname);

            if (resultLen != 0)
            {
                // FullName turns the ini value into an absolute path, resolving a relative value
                // against the current directory.
                DirectoryInfo info = new DirectoryInfo(sb.ToString());
                ProgramPath = info.FullName;
            }

            StringBuilder sb1 = new StringBuilder(2048);
            resultLen = Win32.GetPrivateProfileString("LIB", "DATAPATH", string.Empty, sb1, 2048, pathname);

            if (resultLen != 0)
            {
                DirectoryInfo info = new DirectoryInfo(sb1.ToString());
                DataPath = info.FullName;
            }

            StringBuilder sb2 = new StringBuilder(2048);
            resultLen = Win32.GetPrivateProfileString("LIB", "LOCALDATAPATH", string.Empty, sb2, 2048, pathname);

            if (resultLen != 0)
            {
                DirectoryInfo info = new DirectoryInfo(sb2.ToString());
                LocalDataPath = info.FullName;
            }

            StringBuilder sb3 = new StringBuilder(2048);
            resultLen = Win32.GetPrivateProfileString("INSTALL", "PROGRAMGROUP", string.Empty, sb3, 2048, pathname);

            if (resultLen != 0)
            {
                DirectoryInfo info = new DirectoryInfo(sb3.ToString());
                // Unlike the other keys, only the last path segment is kept here.
                ProgramGroup = info.Name;
            }

            StringBuilder sb4 = new StringBuilder(2048);
            resultLen = Win32.GetPrivateProfileString("INSTALL", "INSTALLSOURCE", string.Empty, sb4, 2048, pathname);

            if (resultLen != 0)
            {
                DirectoryInfo info = new DirectoryInfo(sb4.ToString());
                InstallSource = info.FullName;
            }

            StringBuilder sb5 = new StringBuilder(2048);
            resultLen = Win32.GetPrivateProfileString("INSTALL", "RELEASEYEAR", string.Empty, sb5, 2048, pathname);

            // Set to empty rather than null so that callers can test Length, as DetectSage50 does
            // before converting the year.
            ReleaseYear = resultLen != 0 ? sb5.ToString() : string.Empty;

            var version = FileVersionInfo.GetVersionInfo(Path.Combine(ProgramPath, SAGE50_EXECUTABLE));
            MinorVersion = version.ProductMinorPart.ToString();
            ServiceReleaseVersion = version.ProductBuildPart.ToString();

            StringBuilder sbProductInfo = new StringBuilder(2048);
            resultLen = Win32.GetPrivateProfileString("INSTALL", "VERSION", string.Empty, sbProductInfo, 2048, pathname);

            if (resultLen != 0)
            {
                ProductShortName = sbProductInfo.ToString();

                // The long name is looked up only when the release year is numeric. Enum.Parse is
                // case-sensitive and throws ArgumentException for a VERSION that names no
                // Sage50Flavor member, so PCW gives Sage 50 Complete Accounting while an unknown
                // code fails construction.
                if (int.TryParse(ReleaseYear, out _))
                {
                    ProductLongName = GetDescription((Sage50Flavor)Enum.Parse(typeof(Sage50Flavor), ProductShortName));
                }
            }
        }

        public string PathName { get; private set; }

        public string DataPath { get; private set; }

        public string ProgramPath { get; private set; }

        public string LocalDataPath { get; private set; }

        public string ProgramGroup { get; private set; }

        public string InstallSource { get; private set; }

        public string MajorVersion { get; private set; }

        public string MinorVersion { get; private set; }

        public string ServiceReleaseVersion { get; private set; }

        public string ProductShortName { get; private set; }

        public string ProductLongName { get; private set; }

        public string ReleaseYear { get; private set; }

        #region Sage50Flavor enum

        /// <summary>
        /// Member names must match the ini VERSION values exactly, because the constructor parses
        /// them by name. Each Description supplies the long name, and PPAA and PPAAT share one.
        /// </summary>
        public enum Sage50Flavor
        {
            // Sage 50 US Editions
            #region Sage50 US Editions

            [Description("Sage 50 First Accounting")]
            PFA,
            [Description("Sage 50 Pro Accounting")]
            PAW,
            [Description("Sage 50 Complete Accounting")]
            PCW,
            [Description("Sage 50 Complete Accounting - Educational Version")]
            PCWE,
            [Description("Sage 50 Complete Accounting - Student Version")]
            PCWS,
            [Description("Sage 50 Premium Accounting")]
            PPA,
            [Description("Sage 50 Nonprofits Accounting")]
            PPAN,
            [Description("Sage 50 Manufacturing Accounting")]
            PPAM,
            [Description("Sage 50 Distribution Accounting")]
            PPAD,
            [Description("Sage 50 Construction Accounting")]
            PPAC,
            [Description("Sage 50 Accounting Trial")]
            PPAA,
            [Description("Sage 50 Accounting Trial")]
            PPAAT,
            [Description("Sage 50 Quantum Accounting")]
            PTX,
            [Description("Sage 50 Quantum Accounting Trial")]
            PTXT,
            [Description("Sage 50 Accountant Edition")]
            PTXA, 

            #endregion
        }

        #endregion

        public static string GetDescription(Enum value)
        {
            // Looks up the enum field by the value's name and returns its first Description, or
            // the name itself when the field has none.
            var fieldInfo = value.GetType().GetField(value.ToString());
            var attributes = (DescriptionAttribute[])fieldInfo.GetCustomAttributes(typeof(DescriptionAttribute), false);

            return attributes.Length > 0 ? attributes[0].Description : value.ToString();
        }
    }
}
