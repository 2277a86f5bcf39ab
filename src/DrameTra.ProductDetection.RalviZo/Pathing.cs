using System.IO;
using System.Runtime.InteropServices;
using System.Text;

/// <summary>
/// Contains helper functions for resolving, normalizing, and checking paths.
/// </summary>
public static class Pathing
{
    #region DLLImports

    [DllImport("mpr.dll", CharSet = CharSet.Unicode, SetLastError = true)]
// ReSharper disable InconsistentNaming
    public static extern int WNetGetConnection([MarshalAs(UnmanagedType.LPTStr)] string localName, [MarshalAs(UnmanagedType.LPTStr)] StringBuilder remoteName, ref int length);
// ReSharper restore InconsistentNaming

    #endregion

    /// <summary>
    /// Converts the specified path to a UNC path.
    /// </summary>
    /// <param name="originalPath">The path.</param>
    /// <returns>UNC file name</returns>
    public static string GetUNCPath(string originalPath)
    {
        var universalPath = new StringBuilder(512);
        var capacity = universalPath.Capacity; // Buffer size

        // Only paths of the form "X:..." longer than two characters are tried; UNC paths and
        // relative paths are returned unchanged.
        if (originalPath.Length > 2 && originalPath[1] == ':')
        {
            // Driver letter
            var c = originalPath[0];
            if (c >= 'a' && c <= 'z' || c >= 'A' && c <= 'Z')
            {
                // Driver mapping
                var error = WNetGetConnection(originalPath.Substring(0, 2), universalPath, ref capacity);
                if (error == 0)
                {
                    // Get UNC path
                    var dir = new DirectoryInfo(originalPath);
                    // Strips the root so only the folder part is appended, e.g. "Z:\Reports\Repo"
                    // mapped to "\\srv\share" gives "\\srv\share\Reports\Repo".
                    string path = Path.GetFullPath(originalPath).Substring(Path.GetPathRoot(originalPath).Length);
                    return Path.Combine(universalPath.ToString().TrimEnd(), path);
                }
            }
        }
        // Unmapped or local drives, or any lookup error, leave the path as given.
        return originalPath;
    }

    /// <summary>
    /// Check if the specified path is a network path.
    /// </summary>
    /// <param name="Path">The original path.</param>
    /// <returns>true/false</returns>
    public static bool IsNetworkFolder(string Path)
    {
        // An empty path counts as not a network folder; a null path throws.
        return Path.Length != 0 ? GetUNCPath(Path).StartsWith(@"\\") : false;
    }
}
