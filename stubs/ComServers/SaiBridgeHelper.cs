// Stand-in for the ERP's COM server SAI_BRIDGE_HELPER.CHelper, which Ixvafen's Information reaches
// through CreateObject. Its shared data location is the setting SAI_SHARED_DATA_LOCATION (an
// environment variable; empty when unset). It refuses every licence question.
using System;
using System.Runtime.InteropServices;

namespace SAI_BRIDGE_HELPER
{
    [ComVisible(true), ProgId("SAI_BRIDGE_HELPER.CHelper")]
    public class CHelper
    {
        public string GetAccpacSharedDataLocation(bool Refresh)
        {
            return Environment.GetEnvironmentVariable("SAI_SHARED_DATA_LOCATION") ?? "";
        }

        public bool IsADMINON => false;
        public bool IsOLAPON => false;
        public bool IsGENIEOn => false;
        public bool NotLicensed => true;
        public int ReportViewerLicCount => 0;
        public int ReportManagerLicCount => 0;

        public bool IsAccpacUserAccpacAuthorisedForModule(string AccpacUserID, string AccpacSecurityResourceID, bool ThrowErrors, bool MsgBoxErrors)
        {
            return false;
        }
    }
}
