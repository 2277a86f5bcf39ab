/*
 * Caches installation settings that are read once through a PastelBICHelper: the repository path
 * and two registration flags. Every public property first calls ReadPastelBICSettings, which does
 * the work only until one read completes, so later reads return the cached fields. The helper mode
 * depends on which executable sits beside the running assembly, found through getExecutingPath.
 * IsPastelInstalled turns any exception from that read into false.
 */
using System;
using ElsaRex.BIC.Helper.COMWrapper18;
using System.IO;
using System.Reflection;
using System.Security.Principal;
using Ini;


namespace ElsaRex.BIC.Bridge
{
    public static class PastelBICSettings
    {
        private static string _repos_Path = "";
        private static bool _BICStandardRegistered = false;
        private static bool _BICAdvancedRegistered = false;
        /// <summary>
        /// Set only after all three helper calls return, so a read that throws is tried again on
        /// the next property access.
        /// </summary>
        private static bool _initialised = false;

        /// <summary>
        /// Determine if Pastel is installed
        /// </summary>
        public static bool IsPastelInstalled
        {
            get
            {
                try
                {
                    // Installed here means only that the settings read finished without throwing;
                    // the repository path may still be empty.
                    ReadPastelBICSettings();
                    return true;
                }
                catch (Exception e)
                {
                    return false;
                }
                
               
            }
        }

        /// <summary>
        /// Path to the repository
        /// </summary>
        public static string Repository
        {
            get
            {
                ReadPastelBICSettings();
                return _repos_Path;
            }
        }

        /// <summary>
        /// Is BIC Std Registered
        /// </summary>
        public static bool BICStandardRegistered
        {
            get 
            {
                ReadPastelBICSettings();
                return _BICStandardRegistered;
            }
        }

        /// <summary>
        /// Is BIC AD Registered
        /// </summary>
        public static bool BICAdvancedRegistered
        {
            get
            {
                ReadPastelBICSettings();
                return _BICAdvancedRegistered;
            }
        }

        
        private static void ReadPastelBICSettings()
        {
            if (!_initialised)
            {
                PastelBICHelper helper = null;
                helper = new PastelBICHelper();

                // Only the Xpress executable selects Express mode; finding the Partner executable
                // or neither file both give false.
                if (PastelXPressEXEExists())
                    helper.IsPastelExpressBICProduct = true;
                else if (PastelPartnerEXEExists())
                    helper.IsPastelExpressBICProduct = false;
                else
                    helper.IsPastelExpressBICProduct = false;

                _repos_Path = helper.PastelServerID();
                _BICStandardRegistered = helper.IsBICStandardRegistered();
                _BICAdvancedRegistered  = helper.IsBICAdvancedRegistered();
                
                _initialised = true;
                helper = null;
            }
        }

        public static string getExecutingPath()
        {
            bool isLocalOnMac = false;
            string tmpPath = Path.GetDirectoryName
                (Assembly.GetExecutingAssembly().GetName().CodeBase);
            isLocalOnMac = tmpPath.ToLower().StartsWith("file:\\");
            tmpPath = tmpPath.Replace("file:\\", "");
            if (!(!isLocalOnMac || Directory.Exists(tmpPath)))
            {
                tmpPath = "\\\\" + tmpPath;
            }
            return tmpPath;
        }


        public static bool IsUserInBuiltInAdministratorRole()
        {
            WindowsIdentity identity = WindowsIdentity.GetCurrent();
            // Stops with an exception rather than building a principal from a missing identity.
            if (identity == null)
                throw new InvalidOperationException("Couldn't get the current user identity");
            WindowsPrincipal principal = new WindowsPrincipal(identity);
            return principal.IsInRole(WindowsBuiltInRole.Administrator);
        }


        public static bool PastelXPressEXEExists()
        {
            return DoesFileExistInAppDirectory("BICXpressv12.exe");
        }

        public static bool PastelPartnerEXEExists()
        {
            return DoesFileExistInAppDirectory("BICPartnerv12.exe");
        }

        private static bool DoesFileExistInAppDirectory(string Filename)
        {
            string tmpPath = "";
            tmpPath = getExecutingPath();
            // Joins with a backslash, so the file is looked for directly beside the running
            // assembly and not in any subfolder.
            tmpPath = tmpPath + "\\" + Filename;
            if (File.Exists(tmpPath))
                return true;
            else
                return false;
        }



    }
}
