using System.ComponentModel;
using System.IO;
using System;

namespace DrameTra.ProductDetection.RalviZo
{
    [Serializable()]
    class Repository
    {
        private const int EvdaviaIgnoreMessageNumber = -1147121405;

        /// <summary>
        /// Gets the actual folder or server path of the Sage Report Repository.
        /// </summary>
        public string Path
        {
            get
            {
                return GetEvdaviaStandardRepositoryFolder();
            }
        }

        /// <summary>
        /// Gets the location of the Sage Report Repository from Evdavia settings file.
        /// </summary>
        /// <returns>Sage Repository Path in EvdaviaStandard</returns>
        private string GetEvdaviaStandardRepositoryFolder()
        {
            // Null here means the settings folder or Config.ini is absent; the caller treats that
            // as "no repository" rather than an error.
            var objIni = GetDefaultIniFile();
            if (objIni == null)
                return null;
            const string key = "Path";
            const string section = "Repository";
            // An absent key yields an empty string, which fails the Directory.Exists check below
            // and throws.
            var final = objIni.IniReadValue(section, key);
            if (!Directory.Exists(final))
                throw new Win32Exception(EvdaviaIgnoreMessageNumber, "No Repository Folder specified");
            // A mapped drive letter is turned into its network share path; the result is checked
            // again because the UNC form may not be reachable even when the drive letter is.
            var repPath = Pathing.GetUNCPath(final);
            if (!Directory.Exists(repPath)) throw new Win32Exception(EvdaviaIgnoreMessageNumber, "No Repository Folder specified");
            return repPath;
        }

        /// <summary>
        /// Gets the default Ini file for evdavia.
        /// </summary>
        /// <returns>Default Ini file instance</returns>
        private static Ini.IniFile GetDefaultIniFile()
        {
            var evdaviaSettingsFolder = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
            // Do not localize. File Path
            evdaviaSettingsFolder = evdaviaSettingsFolder + @"\SageEvdavia\DrameTraReporting"; 
            // The settings file is opened with CreateFileIfNotExist false, so a missing file is
            // reported as null here and never created.
            if (!Directory.Exists(evdaviaSettingsFolder)) return null;
            // Do not localize. File Path
            string iniFilePath = evdaviaSettingsFolder + @"\Config.ini"; 
            if (File.Exists(iniFilePath))
            {
                return new Ini.IniFile(iniFilePath, false, false);
            }
            return null;
        }

    }
}
