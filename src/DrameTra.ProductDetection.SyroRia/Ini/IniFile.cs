/*
 * Wraps one INI file path and reads and writes its values through the Windows profile-string
 * functions in kernel32. The constructors settle the path, optionally under the executing
 * assembly's directory, and check that the file exists, either throwing or creating an empty file.
 * Reads return at most 255 characters, and a missing key gives an empty string, or 0 from
 * IniReadNumber.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;
using System.IO;
using System.Reflection;

namespace Ini
{
    public class IniFile
    {
        /// <summary>
        /// Public and mutable; every read and write uses whatever path holds at call time.
        /// </summary>
        public string path;

        [DllImport("kernel32")]
        private static extern long WritePrivateProfileString(string section, string key,
            string val, string filePath);
        [DllImport("kernel32")]
        private static extern int GetPrivateProfileString (string section, string key,
    string def, StringBuilder retVal, int size, string filePath);

        public IniFile(string INIPath)
        {
            path = INIPath;
            if (!File.Exists(path))
            {
                // Throws a base Exception whose message carries the path, so callers can't catch a
                // more specific type.
                throw new System.Exception(string.Format("{0} does not exist", path));
            }
        }

        public IniFile(string INIPath, bool IniInAssemblyDir)
        {
            // For example, "settings.ini" with the assembly in C:\App gives C:\App\settings.ini.
            if (IniInAssemblyDir)
                path = Path.Combine(getExecutingPath(), INIPath);
            else
                path = INIPath;

            if (!File.Exists(path))
            {
                throw new System.Exception(string.Format("{0} does not exist", path));
            }
        }

        public IniFile(string INIPath, bool IniInAssemblyDir, bool CreateFileIfNotExist)
        {
            if (IniInAssemblyDir)
                path = Path.Combine(getExecutingPath(), INIPath);
            else
                path = INIPath;

            if (!File.Exists(path))
            {
                if (CreateFileIfNotExist)
                {
                    // Close releases the handle File.Create opens so the profile functions can use
                    // the file; the constructor then returns, since the file now exists.
                    File.Create(path).Close();
                    return;
                }
                else
                {
                    throw new System.Exception(string.Format("{0} does not exist", path));
                }
            }
        }

        public void IniWriteValue(string Section, string Key, string Value)
        {
            // The result of the call is not checked, so a failed write goes unreported.
            WritePrivateProfileString(Section, Key, Value, this.path);
        }

        public string IniReadValue(string Section, string Key)
        {
            StringBuilder temp = new StringBuilder(255);
            // The default "" is used when the section or key is absent; values longer than the
            // buffer come back cut short.
            GetPrivateProfileString(Section, Key, "", temp,
                                            255, this.path);

            return temp.ToString();

        }

        public int IniReadNumber(string Section, string Key)
        {

            StringBuilder temp = new StringBuilder(255);

            GetPrivateProfileString(Section, Key, "", temp,
                                            255, this.path);

            // An empty or missing value gives 0; non-numeric text makes Convert.ToInt32 throw
            // FormatException, and out-of-range digits throw OverflowException.
            if (String.IsNullOrEmpty(temp.ToString()))
                return 0;
            else
                return Convert.ToInt32(temp.ToString());

        }

        // returns the directory where the Executing File lives
        // Used for locating ini files in the local directory.
        private string getExecutingPath()
        {

            string tmp = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase);
            tmp = tmp.Replace(@"file:\", "");

            return tmp;

        }
    }

}
