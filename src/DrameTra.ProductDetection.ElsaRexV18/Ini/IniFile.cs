namespace Ini
{
    using System;
    using System.Runtime.InteropServices;
    using System.Text;
    using System.Reflection;
    using System.IO;

    public class IniFile
    {
        public string path;

        [DllImport("kernel32")]
        private static extern long WritePrivateProfileString(string section,
            string key, string val, string filePath);
        [DllImport("kernel32")]
        private static extern int GetPrivateProfileString(string section,
                 string key, string def, StringBuilder retVal,
            int size, string filePath);

        /// <summary>
        /// INIFile Constructor.
        /// </summary>
        public IniFile(string INIPath)
        {
            path = INIPath;
            // Every constructor throws unless the file exists (or was just created), so an
            // instance always starts out pointing at an existing file.
            if (!File.Exists(path))
            {
                throw new Exception(String.Format("{0} does not exist", path));
            }
        }

        /// <summary>
        /// INIFile Constructor allows you to pass a ini file that is in the current application folder
        /// </summary>
        public IniFile(string INIPath, bool IniInAssemblyDir)
        {
            if (IniInAssemblyDir)
            {
                path = Path.Combine(this.getExecutingPath(), INIPath);
            }
            else
            {
                path = INIPath;
            }

            if (!File.Exists(path))
            {
                throw new Exception(String.Format("{0} does not exist", path));
            }
        }

        /// <summary>
        /// INIFile Constructor allows you to pass a ini file that is in the current application folder
        /// </summary>
        public IniFile(string INIPath, bool IniInAssemblyDir, bool CreateFileIfNotExist)
        {
            if (IniInAssemblyDir)
            {
                path = Path.Combine(this.getExecutingPath(), INIPath);
            }
            else
            {
                path = INIPath;
            }

            if (!File.Exists(path))
            {
                if (CreateFileIfNotExist)
                {
                    // File.Create returns an open stream; closing it at once releases the handle
                    // so later profile writes can open the file.
                    File.Create(path).Close();
                }
                else
                {
                    throw new Exception(String.Format("{0} does not exist", path));
                }
            }
        }

        /// <summary>
        /// Write Data to the INI File
        /// </summary>
        /// <PARAM name="Section"></PARAM>
        /// Section name
        /// <PARAM name="Key"></PARAM>
        /// Key Name
        /// <PARAM name="Value"></PARAM>
        /// Value Name
        public void IniWriteValue(string Section, string Key, string Value)
        {
            // The native return value is ignored, so a failed write is not reported to the caller.
            WritePrivateProfileString(Section, Key, Value, this.path);
        }

        /// <summary>
        /// Read Data Value From the Ini File
        /// </summary>
        public string IniReadValue(string Section, string Key)
        {
            StringBuilder stringBuilderValue = new StringBuilder(255);
            // The buffer holds 255 characters including the terminator, so longer values come back
            // cut short; a missing key gives the "" default.
            GetPrivateProfileString(Section, Key, "", stringBuilderValue, 255, this.path);

            return stringBuilderValue.ToString();
        }

        /// <summary>
        /// Read Value from Ini File. Returns a Int number
        /// </summary>
        public int IniReadNumber(string Section, string Key)
        {
            StringBuilder stringBuilderValue = new StringBuilder(255);
            GetPrivateProfileString(Section, Key, "", stringBuilderValue, 255, this.path);

            // if no value is read returning a zero
            if(String.IsNullOrEmpty(stringBuilderValue.ToString()))
            {
                return 0;
            }

            // A missing or empty value gives 0; text outside the int range throws
            // OverflowException and non-numeric text throws FormatException.
            return System.Convert.ToInt32(stringBuilderValue.ToString());
        }

        private string getExecutingPath()
        {
            string filename;
            filename = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase);
            // executing path includes file:\

            filename = filename.Replace(@"file:\", "");
            return filename;
        }

    }
}
