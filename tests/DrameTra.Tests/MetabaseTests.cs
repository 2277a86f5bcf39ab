/*
 * Checks that the update set holds exactly one update with the expected version, key and script,
 * and that each All call returns a new collection.
 */
using System.Linq;
using Evdavia.NET.Interfaces.Metabase;
using Xunit;

namespace DrameTra.Tests
{
    public class MetabaseTests
    {
        [Fact]
        public void AllGivesThe692UpdateWithItsScriptAndKey()
        {
            IMetabaseUpdateSet set = new Evdavia.NET.Metabase.Updates();
            IMetabaseUpdate update = set.All().Single();
            Assert.Equal("6.9.2", update.Version);
            Assert.Equal("5d8ee683-6460-425e-8811-a8c474b76025", update.RelevantOEMKey);
            Assert.Contains("INSERT INTO MetabaseVersion", update.UpdateScript);
            Assert.NotSame(set.All(), set.All());
        }
    }
}
