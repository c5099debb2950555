using System.IO;
using CU;
using LANLETEC.Tests;
using Xunit;

namespace CU.Tests
{
    public class UtilityTests
    {
        [Fact]
        public void Settings_GlobalAndLocal_RoundTripThroughTheParameterFolders()
        {
            string ROOT = Path.Combine(Path.GetTempPath(), "CUTESTS_" + Path.GetRandomFileName());
            Directory.CreateDirectory(ROOT);
            G.ROOTDIR = ROOT;
            G.U.SetT("CURRENTENQDIR", "ENQ1");
            using (new DIALOGS())
            {
                G.U.SetT("KEY1", "VAL1", true);
            }
            Assert.Equal("ENQ1", G.U.GetT("CURRENTENQDIR"));
            Assert.Equal("VAL1", G.U.GetT("KEY1", true));
            Assert.True(File.Exists(Path.Combine(ROOT, "ENQUETES", "ENQ1", "PARAMETERS", "KEY1")));
            Assert.True(G.U.PushLocal("ENQ2"));
            Assert.False(G.U.PushLocal("ENQ3"));
            Assert.True(G.U.PopLocal());
            Assert.Equal("ENQ1", G.U.GetT("CURRENTENQDIR"));
        }
    }
}
