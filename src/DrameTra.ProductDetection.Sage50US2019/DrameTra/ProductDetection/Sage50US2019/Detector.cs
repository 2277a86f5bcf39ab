/*
 * Finds the Sage 50 US repository folder on this workstation and reports it through the ISIDetect
 * members. RunDetection asks a DetectSage50 for one Peachtree ini via SelectPeachtreeIni. It
 * builds a folder path from that ini's data path and product short name, and keeps the folder only
 * if the folder holds the repository file. At each failing step the code either returns null or
 * throws, depending on ThrowExceptionsOnNonDetection.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Sage.Sage50US2019.Discovery;
using System.Text;

namespace DrameTra.ProductDetection.Sage50US2019
{
    public class Detector
        : ISIDetect
    {
        private const string PRODUCT_CODE_SI_SAGE50US_2019 = "SG50USV17";
        #region Private Members
        /// <summary>
        /// Holds the found or manually set folders, of which only index 0 is read. RepositoryFolder
        /// therefore throws ArgumentOutOfRangeException until detection succeeds or
        /// SetRepositoryManually runs.
        /// </summary>
        private List<string> _reposPaths = new List<string>();
        private bool _detected;

        #endregion

        #region ISIDetect Members

        public string ProductName
        {
            get { return "Sage 50 US"; }
        }

        public bool Detected
        {
            get { return _detected; }
        }
        /// <summary>
        /// Returns the repository folder
        /// </summary>
        public string RepositoryFolder
        {
            get { return _reposPaths[0]; }
        }
        public bool ThrowExceptionsOnNonDetection { get; set; }


        public void RunDetection()
        {
            var detectedFolder = GetSIRepositoryFile();

            if (detectedFolder != null)
            {
                // Each successful run appends another entry, so after repeated runs
                // RepositoryFolder still reports the folder from the first run.
                _reposPaths.Add(detectedFolder);
            }
        }

        private string GetSIRepositoryFile()
        {
            var detect = new DetectSage50();
            var peachInfo = SelectPeachtreeIni(detect);

            if (null == peachInfo)
            {
                if (ThrowExceptionsOnNonDetection)
                {
                    throw new Exception("Peachtree is not installed on this workstation");
                }
                return null;
            }

            var sb = new StringBuilder();
            // With DataPath C:\Data and ProductShortName PCW this yields C:\Data\Busint\PCW\. The
            // trailing backslash lets the repository file name be appended directly.
            sb.AppendFormat(@"{0}\{1}\{2}\", peachInfo.DataPath, "Busint",
                            peachInfo.ProductShortName);

            var dirOrFile = sb.ToString();
            var repoFile = string.Empty;

            if (Directory.Exists(dirOrFile))
            {
                repoFile = dirOrFile + "evdavia.svd";
                if (File.Exists(repoFile))
                {
                    // This is the only place _detected is set, and it is never cleared, so a later
                    // failing run leaves it true.
                    _detected = true;
                    return dirOrFile;
                }
                if (ThrowExceptionsOnNonDetection)
                {
                    throw new Exception(string.Format("The SI repository file {0} does not exist", repoFile));
                }

                return null;
            }
            else
            {
                if (ThrowExceptionsOnNonDetection)
                {
                    throw new Exception(string.Format("The folder {0} does not exist", dirOrFile));
                }
                return null;
            }
        }

        /// <summary>
        /// The Peachtree ini whose installation this detector looks in: the newest one.
        /// </summary>
        protected virtual PeachtreeIniInfo SelectPeachtreeIni(DetectSage50 detect)
        {
            return detect.GetNewestPeachtreeIni();
        }

        public int ProductId
        {
            get { return 1; }
        }

        /// <summary>
        /// Always returns false
        /// </summary>
        public bool RequiresManualRepositoryIdentification { get { return false; } }
        /// <summary>
        /// Sets the folder without changing Detected. It adds the folder when the list is empty and
        /// otherwise overwrites the first entry, leaving any later entries in place.
        /// </summary>
        public void SetRepositoryManually(string Folder)
        {
            if (_reposPaths.Count == 0)
            {
                _reposPaths.Add(Folder);
                return;
            }
            _reposPaths[0] = Folder;
        }
        public string Code { get { return PRODUCT_CODE_SI_SAGE50US_2019; } }

        #endregion
    }
}
