/*
 * Wraps one INI file path and reads or writes its entries through the Windows profile-string
 * functions in kernel32. Each constructor resolves the path, optionally against the assembly's
 * folder, and checks that the file exists. Only the three-argument form can create an empty file
 * instead of throwing. Reads and writes then pass the stored path to the API on every call.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Text;
using System.Reflection;

namespace Ini
{
    public class IniFile
    {
        public string path;

        [DllImport("kernel32")]
        static extern long WritePrivateProfileString(string section, string key, string val, string filePath);
        [DllImport("kernel32")]
        static extern int GetPrivateProfileString(string section, string key, string def, StringBuilder retVal, int size, string filePath);

        /// <summary>
        /// INIFile Constructor.
        /// </summary>
        public IniFile(string INIPath)
        {
            path = INIPath;
            if (!File.Exists(path))
                throw new Exception(string.Format("{0} does not exist", path));

        }

        public IniFile(string INIPath, bool IniInAssemblyDir)
        {
            if (IniInAssemblyDir)
                path = Path.Combine(getExecutingPath(), INIPath);
            else
                path = INIPath;
            if (!File.Exists(path))
                throw new Exception(string.Format("{0} does not exist", path));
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
                    // Close releases the handle that File.Create opens, leaving an empty file on
                    // disk for the profile API to use.
                    File.Create(path).Close();

                }
                else
                {
                    throw new Exception(string.Format("{0} does not exist", path));
                }
            }

        }


        public void IniWriteValue(string Section, string Key, string Value)
        {
            WritePrivateProfileString(Section, Key, Value, this.path);
        }


        public string IniReadValue(string Section, string Key)
        {
            var temp = new StringBuilder(255);
            // A missing section or key returns the empty default. The 255-character buffer caps
            // the result, so longer values come back truncated rather than failing.
            GetPrivateProfileString(Section, Key, "", temp, 255, this.path);
            return temp.ToString();

        }

        public int IniReadNumber(string Section, string Key)
        {
            var temp = new StringBuilder(255);
            GetPrivateProfileString(Section, Key, "", temp, 255, this.path);

            // An empty or missing entry counts as 0, not as an error.
            if (String.IsNullOrEmpty(temp.ToString()) == true) return 0;

            // Any whole number in the int range is read; non-numeric text throws.
            return Convert.ToInt32(temp.ToString());
        }

        private string getExecutingPath()
        {
            string codeDirectory = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase);
            codeDirectory = codeDirectory.Replace(@"file:\", "");
            return codeDirectory;

        }

    }
}
