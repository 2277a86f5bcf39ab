using System;
using System.Collections.Concurrent;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Security.Principal;

namespace ElsaRex.BIC.Bridge
{
    public static class PastelBICSettings
    {
        #region SERVER fields

        // BIC fields
        private static string _repos_Path = "";
        private static bool _BICStandardRegistered = false;
        private static bool _BICAdvancedRegistered = false;
        private static bool _initialised = false;

        #endregion

        #region Properties


        /// <summary>
        /// Return whether or not we should attempt to provide reports for Pastel.
        /// This is determined by whether Pastel is installed, not BIC registration, though
        /// each report might require BIC.
        /// </summary>
        public static bool IsPastelInstalled
        {
            get
            {
                try
                {
                    // this reads the COM registry to determine that Pastel has been registered.
                    ReadPastelBICSettings();
                    return true;
                }
                catch (Exception)
                {
                    return false;
                }

            }
        }

        /// <summary>
        /// Get the Pastel repository path that we sent in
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
        /// Allow you to read whether or not you are BIC registered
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
        /// Allow you to read whether or not you are BIC registered
        /// </summary>
        public static bool BICAdvancedRegistered
        {
            get
            {
                ReadPastelBICSettings();
                return _BICAdvancedRegistered;
            }
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Read information about the BIC settings for Pastel from COM Objects
        /// </summary>
        private static void ReadPastelBICSettings()
        {
            if (!_initialised)
            {
                
                ElsaRex.BIC.Helper.COMWrapper18.PastelBICHelper _helper = null;
                _helper = new ElsaRex.BIC.Helper.COMWrapper18.PastelBICHelper();


                // The Express executable is checked first, so if both executables are present the
                // install is treated as Express.
                if (PastelXPressEXEExists())
                {
                    _helper.IsPastelExpressBICProduct = true;
                }
                else if (PastelPartnerEXEExists())
                {
                    _helper.IsPastelExpressBICProduct = false;
                }
                else
                {
                    _helper.IsPastelExpressBICProduct = false;
                }

                
                // If any of these calls throws, _initialised stays false and the whole read is
                // retried on the next property access.
                _repos_Path = _helper.PastelServerID();
                _BICStandardRegistered = _helper.IsBICStandardRegistered();
                _BICAdvancedRegistered = _helper.IsBICAdvancedRegistered();
                // Set only after all three values are stored, so a partially failed read is never
                // cached as complete.
                _initialised = true;
                _helper = null;
               

            }
        }

        /// <summary>
        /// Shouldn't be neccesary, but this sometimes needs to be there. The URL stuff doesn't work all the time...
        /// </summary>
        public static string getExecutingPath()
        {

            bool startsWithFile = false;

            string tmp = Path.GetDirectoryName(Assembly.GetExecutingAssembly().GetName().CodeBase);

            // Remembers whether the path came from a file URI before the prefix is removed.
            startsWithFile = (tmp.ToLower().StartsWith(@"file:\"));
            tmp = tmp.Replace(@"file:\", "");

            // For a network share the URI leaves "file:\server\share", so stripping the prefix
            // gives a path without its leading backslashes; when that folder does not exist, "\\"
            // is restored to make it a UNC path.
            if ((startsWithFile) && (!System.IO.Directory.Exists(tmp)))
            {
                tmp = @"\\" + tmp;
            }
            return tmp;
        }

        /// <summary>
        /// When using the file system for Pastel, you will need administrator rights
        /// </summary>
        public static bool IsUserInBuiltInAdministratorRole()
        {
            WindowsIdentity windowsIdentity = WindowsIdentity.GetCurrent();
            if (windowsIdentity == null)
            {
                // Throws rather than returning false, so callers must handle the failure
                // separately from non-admin.
                throw new InvalidOperationException("Couldn't get the current user identity");
            }
            WindowsPrincipal windowsPrincipal = new WindowsPrincipal(windowsIdentity);
            return windowsPrincipal.IsInRole(WindowsBuiltInRole.Administrator);
        }

        /// <summary>
        /// Used to determine whether it is a Pastel Express install or a Pastel partner install
        /// </summary>
        public static bool PastelXPressEXEExists()
        {
            return DoesFileExistInAppDirectory("SIXpress17.exe");
        }

        /// <summary>
        /// Used to determine whether it is a Pastel Express install or a Pastel partner install
        /// </summary>
        public static bool PastelPartnerEXEExists()
        {
            return DoesFileExistInAppDirectory("SIPartner17.exe");
        }

        private static bool DoesFileExistInAppDirectory(string Filename)
        {
            string tmp = "";
            tmp = PastelBICSettings.getExecutingPath();
            // The executables are looked for beside this assembly, not in any separate install
            // folder.
            tmp = tmp + @"\" + Filename;

            return File.Exists(tmp);

        }

        #endregion

    }

}
