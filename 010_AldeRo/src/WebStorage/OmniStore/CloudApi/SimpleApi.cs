/*
 * Wraps one ClientProfile so callers can sign in, find or create a folder, and copy a remote
 * folder tree to disk without passing the profile each time. AAA should run first, because the
 * other calls use the token and relay addresses it stores. getFolderId reports each outcome
 * through the actionMessage event, and downloadFolder recurses into subfolders and writes only
 * inside the destination folder.
 */
using System;
using System.Xml.Serialization;
using System.IO;
using System.Xml;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography;


using log4net;

using Obsaza.Utility;
using WebStorage.OmniStore.CloudApi.Request;

namespace WebStorage.OmniStore.CloudApi
{
    public class SimpleApi
    {
        private const string CLSNAME = "SimpleApi";

        private static ILog log = log4net.LogManager.GetLogger(CLSNAME);

        private ClientProfile clientProfile;

        public SimpleApi(ClientProfile clientProfile)
        {
            this.clientProfile = clientProfile;
        }

        public bool AAA()
        {
            return BasicApi.AAA(clientProfile);
        }

        /// <summary>
        /// Find-or-create. A folder that exists raises findFolder with true. Otherwise, if
        /// createIfNeeded is set, createFolder runs and raises createFolder with whether an id came
        /// back; if not, findFolder is raised with false. The returned id is null or empty when no
        /// folder was found or made.
        /// </summary>
        public string getFolderId(string ParentId, string folderName, bool createIfNeeded)
        {
            string folderId = BasicApi.getFolderID(folderName, ParentId, clientProfile);
            if(!string.IsNullOrEmpty(folderId))
            {
                actionMessage?.Invoke(this, new ActionEventArgs("findFolder", folderName, true));
            }
            else if (createIfNeeded)
            {
                folderId = ApiProxy.createFolder(clientProfile, folderName, ParentId);
                actionMessage?.Invoke(this, new ActionEventArgs("createFolder", folderName, string.IsNullOrEmpty(folderId) ? false : true));
            }
            else
            {
                actionMessage?.Invoke(this, new ActionEventArgs("findFolder", folderName, false));
            }
            return folderId;
        }

        /// <summary>
        /// Copies one remote folder into destFolder, creating it if needed. Files are downloaded in
        /// place, and each subfolder recurses into a local directory of the same name. A failed
        /// file download is only logged by downloadAFile and does not stop the loop.
        /// </summary>
        public void downloadFolder(string sourceFolderId, string destFolder)
        {
            if (!Directory.Exists(destFolder))
            {
                Directory.CreateDirectory(destFolder);
            }

            

            XmlNodeList[] listNodes = BasicApi.BrowseFolder(sourceFolderId, clientProfile);
            // BrowseFolder returns null lists on failure. Such a folder is logged and skipped,
            // so a failed browse does not abort the download.
            for (int i = 0; i < listNodes.Length; i++)
            {
                if (listNodes[i] == null)
                {
                    log.Warn("Browse failed for folder " + sourceFolderId);
                    continue;
                }
                foreach (XmlNode node in listNodes[i])
                {
                    string id = node.SelectSingleNode("id").InnerText;
                    string display;


                    //for folder without display node
                    if (node.SelectNodes("display").Count == 0)
                    {
                        display = node.SelectNodes("rawfoldername")[0].InnerText;
                    }
                    else
                    {
                        display = node.SelectNodes("display")[0].InnerText;
                        // display is SimpleBase64-encoded, while rawfoldername is used as plain
                        // text.
                        display = SimpleBase64.Decode(display);
                    }

                    string destFilePath = Path.Combine(destFolder, display);

                    // Skips names that would land outside destFolder, such as "..\x" or a rooted
                    // path, which Path.Combine would otherwise follow.
                    if (!IsInsideFolder(destFolder, destFilePath))
                    {
                        log.Warn("Skip entry outside of " + destFolder + ": " + display);
                        continue;
                    }

                    // The slot index from BasicApi.BrowseFolder decides the kind of entry: 0 for
                    // files, 1 for folders.
                    if (i == 0)//file
                    {
                        BasicApi.downloadAFile(clientProfile, id, destFilePath);
                    }
                    else if (i == 1)//folder
                    {
                        downloadFolder(id, destFilePath);
                    }

                }
            }
        }

        /// <summary>
        /// Raised only from getFolderId. Handlers get the action name, the folder name and whether
        /// the action succeeded.
        /// </summary>
        public event ActionMessageEvent actionMessage;
        public delegate void ActionMessageEvent(object sender, ActionEventArgs e);
        public class ActionEventArgs : EventArgs
        {
            public string _action;
            public string _message;
            public bool _status;

            public ActionEventArgs(string action, string message, bool status)
            {
                _action = action;
                _message = message;
                _status = status;
            }
        }

        
        /// <summary>
        /// Resolves both paths and checks the prefix with a trailing separator, ignoring case. With
        /// base C:\dl, C:\dl\a passes, while C:\dl2\a and C:\x (from ..\x) fail.
        /// </summary>
        private static bool IsInsideFolder(string baseFolder, string path)
        {
            string basePath = Path.GetFullPath(baseFolder);
            if (!basePath.EndsWith(Path.DirectorySeparatorChar.ToString()))
            {
                basePath += Path.DirectorySeparatorChar;
            }
            string fullPath = Path.GetFullPath(path);
            return fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Converts the current time to UTC and formats it with the current culture's default
        /// pattern, so the text differs between cultures.
        /// </summary>
        private string TimeTag()
        {
            DateTime dt = System.DateTime.Now;
            dt = dt.ToUniversalTime();
            return dt.ToString();
        }

    }
}
