namespace ElsaRex.BIC.Bridge
{
    using System;
    using System.IO;
    using System.Security.Principal;
    using System.Reflection;
    using ElsaRex.BIC.Helper.COMWrapper18;

	/// <summary>
	/// Summary description for PastelBICSettings.
	/// </summary>
    public static class PastelBICSettings
	{
        /// <SUMMARY>
		/// True if Pastel is installed
		/// </SUMMARY>
        public static bool IsPastelInstalled
		{
			get
			{
                try
                {
                    ReadPastelBICSettings();
                    return true;
                }
                catch (Exception ) 
                { 
                    return false;
                }
			}
		}

		/// <SUMMARY>
		/// read only property pastel repository path
		/// </SUMMARY>
		public static string Repository
		{
			get
			{
				// Unlike IsPastelInstalled, this lets any exception from the read reach the
				// caller.
				ReadPastelBICSettings();
				return _repos_Path; 
			}
		}

		/// <SUMMARY>
		/// read only property true if BI Connector Standard is registered
		/// </SUMMARY>
        public static bool BICStandardRegistered
	    {
		    get
		    {
				ReadPastelBICSettings();
                return _BICStandardRegistered; 
		    }
	    }

		/// <SUMMARY>
		/// read only property true if BI Connector Advanced is registered
		/// </SUMMARY>
        public static bool BICAdvancedRegistered
	    {
		    get
		    {
				ReadPastelBICSettings();
                return _BICAdvancedRegistered; 
		    }
	    }

        /// <SUMMARY>
        /// Read and cache all the settings required from pastel BIC dll (static so available at any time)
        /// </SUMMARY>
        private static void ReadPastelBICSettings()
        {
            // Settings are read once and reused for the process. _initialised is set only after
            // all three reads succeed, so a throw leaves it false and the next property access
            // retries.
            if (!_initialised)
            {
                PastelBICHelper pastelBIC = null;

                pastelBIC = new PastelBICHelper();

                // The Express check wins when both executables are present; Partner alone and
                // neither both give false.
                if (PastelXPressEXEExists())
                {
                    pastelBIC.IsPastelExpressBICProduct = true;
                }
                else if (PastelPartnerEXEExists())
                {
                    pastelBIC.IsPastelExpressBICProduct = false;
                }
                else
                {
                    pastelBIC.IsPastelExpressBICProduct = false;
                }

                _repos_Path = pastelBIC.PastelServerID();

                _BICStandardRegistered = pastelBIC.IsBICStandardRegistered();
                _BICAdvancedRegistered = pastelBIC.IsBICAdvancedRegistered();
                _initialised = true;

                pastelBIC = null;
            }
        }

        public static string getExecutingPath()
        {
            bool wasFromNetworkDrive = false;

            string filename = System.IO.Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase);

            wasFromNetworkDrive = filename.ToLower().StartsWith("file:\\");

            // executing path includes file:\
            filename = filename.Replace(@"file:\", "");

            // A network path loses its leading slashes. For example, "file:\server\share" becomes
            // "server\share", which does not exist, so "\\" is added back to give
            // "\\server\share". Local paths such as "C:\app" exist and are left unchanged.
            if (wasFromNetworkDrive && !Directory.Exists(filename))
            {                                                                       
                //	PC04670: add UNC into front of path                                                                    
                filename = @"\\" + filename;
            }
            return filename;
        }


        public static bool IsUserInBuiltInAdministratorRole()
        {
            //create a windows identity object for the current user (based on their security token)
            WindowsIdentity windowsID = WindowsIdentity.GetCurrent();

            if (windowsID == null)
                throw new System.InvalidOperationException("Couldn't get the current user identity");

            //create a windows principal object
            WindowsPrincipal windowsPrincipal = new WindowsPrincipal(windowsID);

            //return if the windows principal is in the inbuilt administrator windows group
            return windowsPrincipal.IsInRole(WindowsBuiltInRole.Administrator);
        }

        /// <summary>
        /// Returns true if the SIXpress18.exe file is in the executing assembly's directory
        /// </summary>
        public static bool PastelXPressEXEExists()
        {
            return DoesFileExistInAppDirectory("SIXpress18.exe");
        }

        /// <summary>
        /// Returns true if the SIPartner18.exe file is in the executing assembly's directory
        /// </summary>
        public static bool PastelPartnerEXEExists()
        {
            return DoesFileExistInAppDirectory("SIPartner18.exe");
        }

        private static bool DoesFileExistInAppDirectory(string Filename)
        {
            string filename = "";

            filename = PastelBICSettings.getExecutingPath();
            // A missing file gives false rather than an exception.
            filename = filename + "\\" + Filename;

            return File.Exists(filename);
        }

        /// <SUMMARY>
        /// all settings are cached at class level so access to bridge is only made once per run/call to out-of-process COM DLL
        /// </SUMMARY>
        private static string _repos_Path = "";

        private static bool _BICStandardRegistered = false;
        private static bool _BICAdvancedRegistered = false;
        private static bool _initialised = false;


	}
}
