/*
 * Works out the client's folder paths once, when the class is first used, from the current Windows
 * user's special folders, and CreateDefaults creates the working folders on disk. Most paths sit
 * under roaming AppData. webStoragePath and mirrorFolderPath keep only the drive letter of that
 * path and put a fixed folder at the root of that drive. All fields are static readonly, so a
 * changed profile or drive is seen only by a new process.
 */
using System;
using System.IO;
using Obsaza.Utility;

namespace AldeRo.Helper
{
    public class DefaultFolders
    {
        public static readonly
        string webStorageApplicationDataPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\\Briveria WebStorage";
        public static readonly
        string webStorageMyDocumentPath = Environment.GetFolderPath(Environment.SpecialFolder.Personal) + "\\BRIVERIA WebStorage";

        /// <summary>
        /// Drive letter of the roaming AppData path plus a fixed folder. Example: AppData on C:
        /// gives "C:\BRIVERIA WebStorage".
        /// </summary>
        public static readonly
        string webStoragePath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData).Substring(0, 1) + ":\\BRIVERIA WebStorage";

        /// <summary>
        /// Same AppData subfolder as webStorageApplicationDataPath, since Windows paths ignore
        /// case, one level deeper.
        /// </summary>
        public static readonly
        string downloadTempPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\\Briveria WebStorage\\TempDownload";
        public static readonly
        string uploadTempPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\\Briveria WebStorage\\TempUpload";

        public static readonly
        string trunkFolderPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\\Briveria WebStorage\\UNIQUE";//trunk
        /// <summary>
        /// Keeps only the first character of the AppData path: with AppData at
        /// "D:\Profiles\AppData\Roaming" this becomes "D:\aws". An empty AppData path makes
        /// Substring throw while the class initializes.
        /// </summary>
        public static readonly
        string mirrorFolderPath = (Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData).Substring(0, 1) + ":\\aws"); // mirror

        public static readonly
        string Favorites = Environment.GetFolderPath(Environment.SpecialFolder.Favorites);
        public static readonly
        string LocalApplicationData = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData);
        public static readonly
        string ApplicationData = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
        ///<summary>
        /// eg: C:\Documents and Settings\Administrator\My Documents
        /// Windows2003: C:\Documents and Settings\Administrator\My Documents
        /// WinXP:    C:\Users\Administrator\My Documents
        /// Windows7: C:\Users\Administrator\Documents
        ///</summary>
        public static readonly
        string MyDocuments = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
        public static readonly
        string History = Environment.GetFolderPath(Environment.SpecialFolder.History);
        /// <summary>
        /// Uses the same SpecialFolder.Personal lookup as MyDocuments, so the two fields always
        /// hold the same string.
        /// </summary>
        public static readonly
        string Personal = Environment.GetFolderPath(Environment.SpecialFolder.Personal);
        ///<summary>
        ///eg: C:\Documents and Settings\Administrator\桌面
        ///</summary>
        public static readonly
        string Desktop = Environment.GetFolderPath(Environment.SpecialFolder.Desktop);

        /// <summary>
        /// Checks and creates each folder separately. Directory.CreateDirectory also makes missing
        /// parent folders, so the first call creates the shared AppData subfolder too. An
        /// exception, such as being denied the drive root for the mirror folder, ends the method;
        /// the folders already created stay.
        /// </summary>
        public static void CreateDefaults()
        {
            if (!Directory.Exists(DefaultFolders.downloadTempPath))
                Directory.CreateDirectory(DefaultFolders.downloadTempPath);

            if (!Directory.Exists(DefaultFolders.uploadTempPath))
                Directory.CreateDirectory(DefaultFolders.uploadTempPath);

            if (!Directory.Exists(DefaultFolders.trunkFolderPath))
                Directory.CreateDirectory(DefaultFolders.trunkFolderPath);

            if (!Directory.Exists(DefaultFolders.mirrorFolderPath))
                Directory.CreateDirectory(DefaultFolders.mirrorFolderPath);
        }
    }
}
