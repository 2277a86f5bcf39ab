namespace SI.Sage100v50Detector
{
	using System;
	using System.Collections.Generic;
	using System.IO;
	using Microsoft.Win32;
	using DrameTra.ProductDetection;

	/// <summary>
	/// Provides logic for identifying the DrameTra 5.2 SAGE100PVX data source.
	/// </summary>
	public class Detector : DrameTra.ProductDetection.ISIDetect
	{
		#region "Constants"
			private const string PRODUCT_CODE_SI_SAGE100_PVX = "SAGE100PVX";
		#endregion

		#region  "Common Properties"
		public string ProductName
		{
			get
			{
				return getProductNameFromVersionPrefix();
			}
		}

		/// <summary>
		/// Gets a product name string from the Registry MAS 90 version number prefix
		/// </summary>
		private string getProductNameFromVersionPrefix()
		{
			string version = string.Empty;

			// Opened writable although only read here; returns null when the key is absent.
			using(RegistryKey masVersionKey = Registry.CurrentUser.OpenSubKey("Software\\Sage Software\\MAS 90 Business Desktop\\Settings", true))
			{
				if(masVersionKey != null && masVersionKey.GetValue("Version") is object versionValue)
				{
					string masVersion = versionValue.ToString();
					// Keeps the major digit, the dot and one digit after it, so "5.30.1" gives
					// "5.3". The index comes from the untrimmed string, so leading spaces shift
					// the cut.
					string versionPrefix = masVersion.Trim().Substring(0, masVersion.IndexOf(".") + 2);

					// Any prefix other than the two listed leaves the name empty, as does a
					// missing key or Version value.
					switch (versionPrefix)
					{
						case "5.3":
							version = "Sage 100 ERP 2015";
							break;
						case "5.4":
							version = "Sage 100 ERP 2017";
							break;
					}
                }
			}

			return version;
		}
		#endregion

		#region "Internal Properties"
		private List<string> _reposPaths = new List<string>();

		private bool _detected = false;
		#endregion

		#region  "Private Functions"
		/// <summary>
		/// Gets the path of the repository from the configuration ini file.
		/// </summary>
		protected void GetRepositoryPathFromConfigINI(string ConfigFile)
		{
			string dir = "";
			string file = "";

			Ini.IniFile ini = new Ini.IniFile(ConfigFile);
			dir = ini.IniReadValue("Repository","Path");
			ini = null;

			// An empty path means the key or section is missing, since the read falls back to an
			// empty default.
			if (dir.Length > 0)
			{
				if (Directory.Exists(dir))
				{
					file = dir + "\\evdavia.svd";

					// A folder that exists without this file throws, while a missing folder only
					// leaves detection false.
					if (File.Exists(file))
					{
						// Detected is set only together with adding a path, so a true Detected
						// means the list holds one entry.
						_reposPaths.Add(dir);
						_detected = true;
					}
					else
					{
						throw new Exception(string.Format("{0} does not exist.", file));
					}
				}
			}
		}
		#endregion

		#region "Public Methods"
		/// <summary>
		/// Main search logic that identifies the repository path
		/// </summary>
		public void RunDetection()
		{
			string commonAppData = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData);
			string sagedir = commonAppData + "\\Sage Software";
			string si52dir = sagedir + "\\SageMASIntelligence52";
			string si52file = si52dir + "\\config.ini";

			// Each folder is checked in turn; any missing level leaves Detected false without an
			// error.
			if (Directory.Exists(commonAppData))
			{
				if (Directory.Exists(sagedir))
				{
					if (Directory.Exists(si52dir))
					{
						if (File.Exists(si52file))
						{
							GetRepositoryPathFromConfigINI(si52file);
						}
					 }
				}
			}
		}
		#endregion
		#region "ISIDetect Implementation"
		public bool Detected
		{
			get
			{
				return _detected;
			}
		}

		public string RepositoryFolder
		{
			get
			{
				// Throws when nothing was detected, as the list is then empty.
				return _reposPaths[0];
			}
		}

		public int ProductId
		{
			get
			{
				return 2;
			}
		}

		public bool RequiresManualRepositoryIdentification
		{
			get
			{
				return false;
			}
		}

		public void SetRepositoryManually(string Folder)
		{
			// Replaces the first entry, or adds it when detection found no path.
			if (_reposPaths.Count == 0)
				_reposPaths.Add(Folder);
			else
				_reposPaths[0] = Folder;
		}

		public string Code
		{
			get
			{
				return PRODUCT_CODE_SI_SAGE100_PVX;
			}
		}
		#endregion
	}
}
