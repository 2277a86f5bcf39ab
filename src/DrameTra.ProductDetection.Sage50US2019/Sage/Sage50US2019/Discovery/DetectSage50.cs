using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Sage.Sage50US2019.Discovery
{
    public class DetectSage50
    {
        /// <summary>
        /// Shared by every instance, so one scan serves all detectors in the process.
        /// </summary>
        private static IList<PeachtreeIniInfo> s_iniInfoList = null;

        /// <summary>
        /// Only ini files whose RELEASEYEAR is in this list are kept; a new year must be added here
        /// to be found.
        /// </summary>
        public IEnumerable<int> StandardReleases => new List<int>
                                                       {
                                                           2015,2016,2017,2018,2019,2020,2021,2022,2023,2024
                                                       };

        /// <summary>
        /// GetPeachtreeInfo: a list of all the currently released Peachtree (Accounting) .ini files
        /// </summary>
        public IList<PeachtreeIniInfo> PeachtreeIniInfoList
        {
            get
            {
                // Scans only on first access; an empty result is cached too, so an installation
                // added later stays unseen until the cache is reset. The list is cached only once
                // the scan has finished, so a scan that throws is made again on the next access.
                if (null == s_iniInfoList)
                {
                    var iniInfoList = new List<PeachtreeIniInfo>();

                    string appDataDir = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);

                    string iniPath = Path.Combine(appDataDir, "Sage", "PeachTree");

                    DirectoryInfo dirInfo = new DirectoryInfo(iniPath);

                    if (dirInfo.Exists)
                    {
                        // The pattern matches names such as "Peachtree270.ini" whose stem ends in
                        // zero.
                        foreach (FileInfo inifil in dirInfo.GetFiles("Peachtree*0.ini"))
                        {
                            PeachtreeIniInfo ini = new PeachtreeIniInfo(inifil.FullName);

                            // Convert.ToInt32 throws FormatException on a non-numeric year; an
                            // empty year is skipped.
                            if (ini.ReleaseYear.Length > 0 && StandardReleases.Contains(Convert.ToInt32(ini.ReleaseYear)))
                            {
                                iniInfoList.Add(ini);
                            }
                        }
                    }
                    s_iniInfoList = iniInfoList;
                }

                return s_iniInfoList;
            }
        }

        public PeachtreeIniInfo GetNewestPeachtreeIni()
        {
            PeachtreeIniInfo peachIni = null;

            // Returns null when no supported ini file was found.
            if (PeachtreeIniInfoList.Count > 0)
            {
                // get newest major version
                peachIni = PeachtreeIniInfoList.OrderBy(inif => inif.MajorVersion).Last();
            }
            return peachIni;
        }

        /// <summary>
        /// Returns an empty string rather than null when nothing is installed.
        /// </summary>
        public string GetNewestIniDataPath()
        {
            string path = string.Empty;

            PeachtreeIniInfo peachIni = GetNewestPeachtreeIni();
            if (peachIni != null)
                path = peachIni.DataPath;

            return path;
        }

        /// <summary>
        /// Clears the shared cache so the next list access scans the folder again.
        /// </summary>
        public static void ResetIniInfo()
        {
            s_iniInfoList = null;
        }
    }

    public class Discovery
    {
        private DetectSage50 m_detect;

        private DetectSage50 Detector
        {
            get
            {
                if (m_detect == null)
                {
                    m_detect = new DetectSage50();
                }

                return m_detect;
            }
        }

        public bool IsBackOfficeInstalled()
        {
            if (Detector.PeachtreeIniInfoList.Count > 0)
            {
                return true;
            }

            return false;
        }
    }
}
