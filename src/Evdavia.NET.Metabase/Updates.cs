/*
 * Supplies the list of metabase updates: each MetabaseUpdate holds a version, an update script and
 * a key, and Updates gathers them into a collection through its explicit IMetabaseUpdateSet.All
 * implementation.
 */
#region

using System;
using System.Runtime.InteropServices;
using Evdavia.NET.Interfaces.Metabase;
using Evdavia.NET.Metabase.Properties;

#endregion

namespace Evdavia.NET.Metabase
{
    [ComVisible(true)]
    public class MetabaseUpdate : IMetabaseUpdate
    {
        public MetabaseUpdate(String Version,
            String UpdateScript,
            String RelevantOEMKey)
        {
            this.Version = Version;
            this.UpdateScript = UpdateScript;
            this.RelevantOEMKey = RelevantOEMKey;
        }

        ~MetabaseUpdate()
        {

        }

        public String Version { get; set; }

        public string UpdateScript { get; set; }

        public String RelevantOEMKey { get; set; }
    }

    [ComVisible(true)]
    public class Updates : IMetabaseUpdateSet
    {
        public Updates()
        {
        }

        /// <summary>
        /// Explicit interface implementation, so All is callable only through an IMetabaseUpdateSet
        /// reference; each call builds a new collection, so callers never share one instance.
        /// </summary>
        MetabaseUpdateCollection IMetabaseUpdateSet.All()
        {
            var Result = new MetabaseUpdateCollection();

            #region Static SQL Patches

            // The script text is read from the project's resources; the GUID string is stored
            // unchanged as RelevantOEMKey.
            Result.Add(new MetabaseUpdate("6.9.2", Resources.MB_6_9_2, "5d8ee683-6460-425e-8811-a8c474b76025"));

            #endregion

            return Result;
        }
    }
}
