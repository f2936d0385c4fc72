using System.IO;

namespace Obsaza.Utility
{
    /// <summary>
    /// Counts the files and bytes under a folder. The totals add up in the static fields until a
    /// caller resets them, and each call returns the running total.
    /// </summary>
    public static class Folder
    {
        public static string fileList = "";
        public static long sizeInBytes = 0;
        public static long totalCount = 0;

        private static SearchOption Option(bool includeSubfolders)
        {
            return includeSubfolders ? SearchOption.AllDirectories : SearchOption.TopDirectoryOnly;
        }

        public static long Count(string path, bool includeSubfolders)
        {
            totalCount += Directory.GetFiles(path, "*", Option(includeSubfolders)).Length;
            return totalCount;
        }

        public static long Size(string path, bool includeSubfolders)
        {
            foreach (string file in Directory.GetFiles(path, "*", Option(includeSubfolders)))
            {
                sizeInBytes += new FileInfo(file).Length;
            }
            return sizeInBytes;
        }
    }
}
