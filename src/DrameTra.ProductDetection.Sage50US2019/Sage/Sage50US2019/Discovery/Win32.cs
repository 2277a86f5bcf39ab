using System.Runtime.InteropServices;
using System.Text;

namespace Sage.Sage50US2019.Discovery
{
    /// <summary>
    /// The Windows ini-file call that PeachtreeIniInfo reads the Peachtree ini files with.
    /// </summary>
    internal static class Win32
    {
        [DllImport("kernel32")]
        internal static extern int GetPrivateProfileString(string section, string key, string def, StringBuilder retVal, int size, string filePath);
    }
}
