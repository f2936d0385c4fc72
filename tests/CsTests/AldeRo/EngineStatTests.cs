using System.IO;
using WeldeBex;
using Xunit;

namespace CsTests.AldeRo
{
    /// <summary>The engine's status values are read by the client where the engine writes them.</summary>
    public partial class EngineTests
    {
        [Fact]
        public void ScanCountsStandWhereTheClientReadsThem()
        {
            File.WriteAllText(Path.Combine(syncPath, "a.txt"), "hello");

            bp.scanSyncFolders(false);

            PublicFunction pf = PublicFunction.GetPF("0", Path.GetDirectoryName(syncPath));
            string previous = pf.TempUID;
            pf.TempEncryptUID = pf.USERID; // signed in as the engine's user
            pf.TempUID = user;
            try
            {
                Assert.Equal(5, pf.get_BackupState_RuleTotalSize(syncPath));
                Assert.Equal(5, pf.get_BackupState_RuleProcessedSize(syncPath));
            }
            finally
            {
                pf.TempUID = previous;
            }
        }
    }
}
