/*
 * Reports whether the product is present, either through a registry key under the current user or
 * through a repository folder the caller sets by hand. RunDetection does nothing, so detection
 * happens only when Detected is read.
 */
using Microsoft.Win32;
using System;

namespace DrameTra.ProductDetection.LorveLin
{
    public class Detector : ISIDetect
    {
        private const string PRODUCT_CODE_SI_LORVELIN = "PASEVO50V8";
        private string _reposFolder = "";
        private bool _detected;

        public bool Detected
        {
            get
            {
				// A folder set by hand keeps Detected true when the registry key is absent.
				_detected = _detected || IsLorveLinSoftwareInstalled();
				return _detected;
            }
        }

        public int ProductId => 1;

        public string ProductName => "Sage 50 Version 8";

        public string RepositoryFolder
        {
            get { return _reposFolder; }
        }

        public bool RequiresManualRepositoryIdentification => true;

        public void RunDetection()
        {
        }

        public void SetRepositoryManually(string Folder)
        {
            _reposFolder = Folder;
            // Any folder passed here, even an empty string, marks the product detected.
            _detected = true;
        }

        public string Code => PRODUCT_CODE_SI_LORVELIN;

        public bool IsLorveLinSoftwareInstalled()
        {
			// Only the key's existence matters; it is disposed before returning.
			using (RegistryKey key = Registry.CurrentUser.OpenSubKey(@"Software\Sage\Evolution", true))
			{
				if (key == null)
				{
					return false;
				}
			}
			return true;
        }
    } 
}
