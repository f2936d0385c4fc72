/*
 * Checks three engine behaviours against the in-process CloudListener. A change sequence saved by
 * one pull keeps the next pull from listing the folder again. An upload from a BackupRule folder
 * follows the Backup_Enable flag of PublicFunction. A local move into a subfolder becomes a server
 * move that the next pull keeps. Every test uses the server, bp, syncPath and user fields that the
 * constructor sets up for that test alone.
 */
using System.IO;
using System.Text;
using Microsoft.Win32;
using WeldeBex;
using Xunit;

namespace CsTests.AldeRo
{
    /// <summary>Values the client and the engine store are read where they are written; moves.</summary>
    public partial class EngineTests
    {
        [Fact]
        public void ChangeSequenceSavedByAPassStopsTheNextPassListingTheFolder()
        {
            // One server file gives the first pull something to fetch, so it lists the folder and
            // stores a change sequence.
            server.Add(CloudListener.SyncRootId, "s.txt", false, Encoding.UTF8.GetBytes("from server"));
            bp.syncFromServer(false);
            // Browse calls made by the first pull; the second pull must add none.
            int listings = server.Calls.FindAll(c => c == "/inforelay/browsefolder/").Count;

            // Nothing changed on the server, so the stored sequence should let this pull skip the
            // listing.
            bp.syncFromServer(false);

            // Guards against passing trivially when the first pull never listed the folder at all.
            Assert.True(listings > 0);
            Assert.Equal(listings, server.Calls.FindAll(c => c == "/inforelay/browsefolder/").Count);
        }

        [Fact]
        public void BackupSwitchedOnByTheClientUploadsAndOffDoesNot()
        {
            // The test relies on this flag being the one that bp.uploadFile reads.
            PublicFunction pf = PublicFunction.GetPF("0", Path.GetDirectoryName(syncPath));
            // Kept so that the finally block restores the flag, which outlives the test.
            bool previous = pf.Backup_Enable;
            string docs = Path.Combine(Path.GetDirectoryName(syncPath), "docs");
            Directory.CreateDirectory(docs);
            // Registers docs as a rule folder beside the sync folder, which the constructor
            // registers with "1".
            Registry.CurrentUser.CreateSubKey(@"Software\OBSAZA\OmniStore\YoStore\" + user + @"\BackupRule").SetValue(docs, "0");
            string file = docs + "\\r.txt";
            File.WriteAllText(file, "backed up");
            try
            {
                pf.Backup_Enable = false;
                // With backup off, the upload is refused with status -999.
                Assert.Equal(-999, bp.uploadFile(file, CloudListener.SyncRootId, true, false, true, false).Status);

                pf.Backup_Enable = true;
                Assert.Equal(0, bp.uploadFile(file, CloudListener.SyncRootId, true, false, true, false).Status);
                // The file lands under the sync root with its leaf name.
                Assert.Equal("backed up", Encoding.UTF8.GetString(server.Find(CloudListener.SyncRootId, "r.txt").Data));
            }
            finally
            {
                pf.Backup_Enable = previous;
            }
        }

        [Fact]
        public void FileMovedIntoASubfolderIsMovedOnTheServerAndStays()
        {
            bp.PCFolderID = "1"; // the host gives the PC's folder; without it the engine keeps no mirror
            Directory.CreateDirectory(Path.Combine(syncPath, "sub"));
            File.WriteAllText(Path.Combine(syncPath, "a.txt"), "moved");
            // The scan creates sub and a.txt on the server, so the later move has entries to act
            // on.
            bp.scanSyncFolders(false);
            CloudListener.Entry sub = server.Find(CloudListener.SyncRootId, "sub");

            File.Move(Path.Combine(syncPath, "a.txt"), Path.Combine(syncPath, "sub", "a.txt"));
            // The engine is given both paths with the "\/" separator form, old path first.
            bp.moveProcess(syncPath + "\\/a.txt", syncPath + "\\/sub\\/a.txt");
            // A pull after the move must neither bring a.txt back to the root nor remove the moved
            // copy.
            bp.syncFromServer(false);

            Assert.Contains("/file/move/", server.Calls);
            Assert.Null(server.Find(CloudListener.SyncRootId, "a.txt"));
            Assert.NotNull(server.Find(sub.Id, "a.txt"));
            Assert.False(File.Exists(Path.Combine(syncPath, "a.txt")));
            Assert.True(File.Exists(Path.Combine(syncPath, "sub", "a.txt")));
        }
    }
}
