/*
 * Reads and writes section/key values in an INI file on disk through the Windows kernel32
 * profile-string functions. Each constructor first settles the path, either as given or relative
 * to the directory the running assembly was loaded from. It then checks that the file exists, and
 * either throws or creates an empty file. Every later read and write uses that stored path.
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
        /// Set only by the constructors; assigning it later redirects all reads and writes without
        /// any existence check.
        /// </summary>
        public string path;

        [DllImport("kernel32")]
		private static extern long WritePrivateProfileString(string section, string key, string val, string filePath);
        
		[DllImport("kernel32")]
		private static extern int GetPrivateProfileString(string section, string key, string def, StringBuilder retVal, int size, string filePath);


		public IniFile(string INIPath)
        {
            path = INIPath;

            if (!File.Exists(path))
                throw new System.Exception(String.Format("{0} does not exist", path));

		}

        public IniFile(string INIPath, bool IniInAssemblyDir)
        {
            if (IniInAssemblyDir)
                path = Path.Combine(getExecutingPath(), INIPath);
            else
                path = INIPath;

            if (!File.Exists(path))
                throw new System.Exception(String.Format("{0} does not exist", path));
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
                    // Close releases the handle that File.Create returns, so the file is not left
                    // open.
                    File.Create(path).Close(); 
                } else
                    throw new System.Exception(String.Format("{0} does not exist", path));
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
        public void IniWriteValue(string Section,string Key,string Value)
		{
            WritePrivateProfileString(Section, Key, Value, this.path);
		}


        /// <summary>
        /// Read Data Value From the Ini File
        /// </summary>
        public string IniReadValue(string Section,string Key)
		{
			StringBuilder temp = new StringBuilder(255);
			// A missing key yields the empty default. Values are cut to fit the 255-character
			// buffer, which includes the terminating null.
			GetPrivateProfileString(Section,Key,"", temp, 255, this.path);
			return temp.ToString();
 
		}

        public int IniReadNumber(string Section, string Key)
        {
            StringBuilder temp = new StringBuilder(255);
            GetPrivateProfileString(Section, Key, "", temp, 255, this.path);
            // A missing key or an empty value both return 0, so they cannot be told apart from a
            // stored 0.
            if(String.IsNullOrEmpty(temp.ToString()))
               return 0;
            // Values outside the int range or non-numeric text throw instead of returning 0.
            return Convert.ToInt32(temp.ToString());
        }

        private string getExecutingPath()
        {
            string p = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase);
            // Strip off file:\ in the beginning of executing path
            p = p.Replace("file:\\", "");
            return p;
        }

    }

}
