// Stand-in for the accounting program's out-of-process BIC COM servers (Express and Partner),
// which PastelBICHelper reaches through CreateObject. The folder that the server reports is the
// setting PASTEL_BIC_SERVER_FOLDER (an environment variable); without it the server is taken as
// not installed and throws. It answers not registered to both registration questions.
using System;
using System.Runtime.InteropServices;

namespace PastelBIC
{
    public abstract class BICServer
    {
        public string PastelServerID()
        {
            string folder = Environment.GetEnvironmentVariable("PASTEL_BIC_SERVER_FOLDER");
            if (string.IsNullOrEmpty(folder))
                throw new COMException("The BIC server is not installed on this workstation.");
            return folder;
        }

        public bool IsBICStandardRegistered() => false;

        public bool IsBICAdvancedRegistered() => false;
    }

    [ComVisible(true), ProgId("PastelBIC.ExpressServer")]
    public class ExpressServer : BICServer
    {
    }

    [ComVisible(true), ProgId("PastelBIC.PartnerServer")]
    public class PartnerServer : BICServer
    {
    }
}
