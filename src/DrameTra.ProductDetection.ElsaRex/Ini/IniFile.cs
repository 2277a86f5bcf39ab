using System;
using System.Text;
using System.Runtime.InteropServices;

using System.IO;
using System.Reflection;

namespace Ini
{
    /// <summary>
    /// Reads and writes to INI Files 
    /// </summary>
    public class IniFile
    {
        public string path;

        [DllImport("kernel32")]
        private static extern long WritePrivateProfileString(string section, string key, string val, string filePath);

        [DllImport("kernel32")]
        private static extern int GetPrivateProfileString(string section, string key, string def, StringBuilder retVal, int size, string filePath);

        /// <summary>
        /// Sets path to INI file, file must exist
        /// </summary>
        /// <param name="INIPath"></param>
        public IniFile(string INIPath)
        {
            path = INIPath;
            // Missing files throw a plain Exception with the full path in the message.
            if(! File.Exists(path))
                throw new Exception(string.Format("{0} does not exist", path));
        }

        /// <summary>
        /// INI Path with option for writing in the Assembly file
        /// </summary>
        /// <param name="INIPath">Path to INI</param>
        /// <param name="IniInAssemblyDir">True to include the assemly path, false to ignore it.</param>
        public IniFile(string INIPath, bool IniInAssemblyDir)
        {
            if (IniInAssemblyDir)
                path = Path.Combine(getExecutingPath(), INIPath);
            else
                path = INIPath;

            bool exists = File.Exists(path);

            if (!exists)
                throw new Exception(string.Format("{0} does not exist", path));
        }

         /// <summary>
        /// INI Path with option for writing in the Assembly file
        /// </summary>
        /// <param name="INIPath">Path to INI</param>
        /// <param name="IniInAssemblyDir">True to include the assemly path, false to ignore it.</param>
        /// <param name="CreateFileIfNotExist">True to create the file</param>
        public IniFile(string INIPath, bool IniInAssemblyDir, bool CreateFileIfNotExist)
        {
            if (IniInAssemblyDir)
                path = Path.Combine(getExecutingPath(), INIPath);
            else
                path = INIPath;

            bool exists = File.Exists(path);

            //Does the ini exist
            if (!exists)
            {
                //Do we want to create a file?
                if (CreateFileIfNotExist)
                {
                    // Close releases the handle at once so the profile API can write to the new
                    // empty file.
                    File.Create(path).Close();
                }
                else
                    throw new Exception(string.Format("{0} does not exist", path));
            }
        }

        public void IniWriteValue(string Section, string Key, string Value)
        {
            // Creates the section and key if missing; the return value is ignored, so a failed
            // write gives no error.
            WritePrivateProfileString(Section, Key, Value, this.path);
        }

        public string IniReadValue(string Section, string Key)
        {
            // Values longer than 254 characters are cut short, since the buffer holds 255
            // including the terminator.
            StringBuilder temp = new StringBuilder(255);
            GetPrivateProfileString(Section, Key, "", temp, 255, this.path);
            return temp.ToString();
        }

         public int IniReadNumber(string Section, string Key)
        {
            StringBuilder value = new StringBuilder(255);
            // A missing key or section yields the empty default, which is returned as 0.
            GetPrivateProfileString(Section, Key, "", value, 255, this.path);

            if (string.IsNullOrEmpty(value.ToString()))
                return 0;
            // Convert.ToInt32 throws FormatException for non-numeric text and OverflowException
            // outside the int range.
            return Convert.ToInt32(value.ToString());
        }

         private string getExecutingPath()
         {
             // Unlike the settings class, a UNC CodeBase is not given its "\\" prefix back here.
             string temp = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase);
             temp = temp.Replace("file:\\", "");
             return temp;
         }
    }
}
