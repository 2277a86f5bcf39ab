/*
 * Checks that a local path is returned unchanged and counts as local, while a path starting with
 * two backslashes is a network folder and an empty path is not.
 */
extern alias RalviZo;
using Xunit;
using Pathing = RalviZo::Pathing;

namespace DrameTra.Tests
{
    public class PathingTests
    {
        [Fact]
        public void LocalPathsStayAndUncPathsAreNetworkFolders()
        {
            Assert.Equal("/srv/reports", Pathing.GetUNCPath("/srv/reports"));
            Assert.False(Pathing.IsNetworkFolder("/srv/reports"));
            Assert.True(Pathing.IsNetworkFolder(@"\\server\share\reports"));
            Assert.False(Pathing.IsNetworkFolder(""));
        }
    }
}
