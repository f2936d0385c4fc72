/*
 * Pulls server-side changes down to the local sync folders. syncFromServer takes per-folder change
 * sequences from a relay server through XML posts (getAllChangeSeq, with a getChangeSeq fallback
 * per folder). It compares them with the sequences kept in the current user's registry and calls
 * downloadFolder only for folders whose sequence moved or is unknown. Every request carries
 * tokenString and etagString, each successful reply replaces etagString, and a status 2 reply
 * clears tokenString, so later requests return at once. The presentation helpers write a mark per
 * file and folder through the mirror-value store, pass a folder's mark up toward the sync roots,
 * and notify the shell so Explorer redraws the changed items.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Xml;
using Microsoft.Win32;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Linq;
using System.Globalization;
using System.Runtime.InteropServices;
using RalvoRio;

namespace RalvoRio.Yostore
{
    internal partial class BulkProcess
    {
        /// <summary>
        /// Records a folder's change sequence on the server, but only when the ChangeSeq registry
        /// key has no non-empty value under currentFolderName yet. syncFromServer calls it with
        /// mainSyncFolder right after the main folder ID is first resolved.
        /// </summary>
        public String setChangeSeq(string currentFolderID, string currentFolderName)
        {
            #region SetChangeSeq
            try
            {
                RegistryKey syncStatKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\ChangeSeq"));
                
                string rtnValue = (string)syncStatKey.GetValue(currentFolderName);
                                
                // A value already saved for this folder name means the server call is skipped
                // entirely.
                if (rtnValue != null && rtnValue != "")
                {
                    return "";
                }                
            }
            catch
            {
            }

            // Any exception while reading the saved value is swallowed, and the method goes on to
            // the server request below.
            if (tokenString == "")
                return "";
            else
            {
                #region
                // An empty etag is replaced by the fixed placeholder before it is sent. Every
                // request method in this file does this, and each successful parse later
                // overwrites it with the server's value.
                if (etagString == "")
                {
                    etagString = "system.new";
                }

                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.XmlResolver = null;

                string mXML;
                string responseXML;

                // The request body holds the session token, the current etag and the folder ID.
                // The reply is never parsed here, only scanned for status codes.
                mXML = "<setchangeseq>" +
                       "<token>" + tokenString + "</token>" +
                       "<scrip>" + etagString + "</scrip>" +
                       "<folderid>" + currentFolderID + "</folderid>" +
                       "</setchangeseq>";

                responseXML = postData(SURL1.infoRelayURL + "/folder/setchangeseq/", mXML, true);

                // Status codes are found by substring search on the raw reply. The closing tag
                // keeps "<status>2</status>" from matching 20 or 22. For status 2, clearing
                // tokenString makes every request method in this file return early until a new
                // token is set.
                if (responseXML.IndexOf("<status>2</status>") != -1)
                {
                    CallApiStatus2OP();
                    tokenString = "";
                    return "";
                }
                else if (responseXML.IndexOf("<status>20</status>") != -1)
                {
                    // Statuses 20 and 22 pass the code on to CallApiStatusNeedResetPwd and leave
                    // the token in place.
                    logger.debugLog("ERROR", "setchangeseq: status 20");
                    CallApiStatusNeedResetPwd("20");
                    return "";
                }
                else if (responseXML.IndexOf("<status>22</status>") != -1)
                {
                    logger.debugLog("ERROR", "setchangeseq: status 22");
                    CallApiStatusNeedResetPwd("22");
                    return "";
                }

                // Every path in this method returns an empty string, so a caller can't tell a
                // skipped call from a failed one or a successful one.
                return "";
                #endregion
            }
            #endregion
        }
        /// <summary>
        /// Fetches the change sequence of every folder in one request and returns a
        /// folderid-to-changeseq map. On success it also updates etagString and the
        /// SyncScanInterval setting. It returns null for an empty token, for any reply without
        /// status 0, and for a parse failure. syncFromServer treats null as "skip this whole run".
        /// </summary>
        public StringDictionary getAllChangeSeq()
        {
            #region getAllChangeSeq
            StringDictionary rtn = new StringDictionary();

            // Without a token no request is made; callers must check for null.
            if (tokenString == "")
            {
                return null;
            }
            else
            {
                #region
                if (etagString == "")
                {
                    etagString = "system.new";
                }

                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.XmlResolver = null;

                string mXML;
                string responseXML;

                mXML = "<getallchangeseq>" +
                       "<token>" + tokenString + "</token>" +
                       "<scrip>" + etagString + "</scrip>" +
                       "</getallchangeseq>";

                responseXML = postData(SURL1.infoRelayURL + "/folder/getallchangeseq/", mXML, true);


                // With full logging on, the request is logged with the token replaced by
                // asterisks, and the response is logged as received.
                if (ShowAllLog)
                {
                    logger.debugLog("INFO", "getAllChangeSeq mXML:" + (String.IsNullOrEmpty(tokenString) ? mXML : mXML.Replace(tokenString, "***")));
                    logger.debugLog("INFO", "getAllChangeSeq responseXML:" + responseXML);
                }

                // The order matters. Status 2 also clears the token. Statuses 20 and 22 trigger
                // the reset-password handling. Status 999 sets a shared flag. Any other non-zero
                // status just yields null.
                if (responseXML.IndexOf("<status>2</status>") != -1)
                {
                    CallApiStatus2OP();
                    xmlDoc = null;
                    tokenString = "";
                    return null;
                }
                else if (responseXML.IndexOf("<status>20</status>") != -1)
                {
                    logger.debugLog("ERROR", "getallchangeseq: status 20");
                    CallApiStatusNeedResetPwd("20");
                    return null;
                }
                else if (responseXML.IndexOf("<status>22</status>") != -1)
                {
                    logger.debugLog("ERROR", "getallchangeseq: status 22");
                    CallApiStatusNeedResetPwd("22");
                    return null;
                }
                else if (responseXML.IndexOf("<status>999</status>") != -1)
                {
                    // OBPD.getAllChangeSeq999ERR stays set here; nothing in this method clears it.
                    OBPD.getAllChangeSeq999ERR = true;
                    logger.debugLog("ERROR", "getAllChangeSeq(): Unexcepted Network Error.");
                    xmlDoc = null;
                    return null;
                }
                else if (responseXML.IndexOf("<status>0</status>") == -1)
                {
                    xmlDoc = null;
                    return null;
                }
                else
                {
                    try
                    {
                        string iso;

                        // The reply is expected to have a getallchangeseq root holding scrip,
                        // syncinterval and repeated syncfolder elements. A missing element makes
                        // Item(0) null, which throws and ends in the catch below.
                        xmlDoc.LoadXml(responseXML);
                        XmlNodeList mainNode = xmlDoc.SelectNodes("getallchangeseq");

                        // The server's scrip becomes the etag for the next request from any of
                        // these methods.
                        etagString = mainNode.Item(0).SelectNodes("scrip").Item(0).InnerText;
                        XmlNodeList folder = mainNode.Item(0).SelectNodes("syncfolder");

                        // The server-supplied sync interval is copied into the SyncScanInterval
                        // setting unless the BackupSetting value TESTCLIENT is "1", so a test
                        // client keeps its own interval.
                        iso = mainNode.Item(0).SelectNodes("syncinterval").Item(0).InnerText;

                        RegistryKey mainKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\BackupSetting"));
                        if ((string)mainKey.GetValue("TESTCLIENT") != "1")
                        {
                            setBackupSettingValue("SyncScanInterval", iso);
                        }
                        mainKey.Close();

                        // StringDictionary keys are case-insensitive, and Add throws on a repeated
                        // folderid. A duplicate therefore lands in the catch, and the whole result
                        // becomes null rather than a partial map.
                        for (int i = 0; i < folder.Count; i++)
                        {
                            rtn.Add(folder.Item(i).SelectNodes("folderid").Item(0).InnerText,
                                    folder.Item(i).SelectNodes("changeseq").Item(0).InnerText) ;
                        }

                        return rtn;

                    }
                    catch 
                    {
                        // Any parse or registry failure is logged and reported as null, the same
                        // as a failed request.
                        logger.debugLog("ERROR", "getAllChangeSeq: Unexcepted Error.");
                        return null;
                    }
                }

                #endregion
            }
            #endregion

        }

        /// <summary>
        /// Asks the server for one folder's change sequence and stores it in ht under inFolderID.
        /// It returns the sequence on success. It returns null for no token, status 2, status 999
        /// or any other non-zero status, and an empty string for statuses 20 and 22 or a parse
        /// failure.
        /// </summary>
        public String getChangeSeq(String inFolderID, String inUserId, ref Hashtable ht) 
        {
            #region getChangeSeq
            string rtn = "";

            if (tokenString == "")
            {
                return null;
            }
            else
            {
                #region
                if (etagString == "")
                {
                    etagString = "system.new";
                }

                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.XmlResolver = null;

                String mXML;
                String responseXML;

                // A request for the caller's own folder (empty inUserId or equal to userID) is
                // sent with isgroupaware 0 and the three-argument postData. A folder belonging to
                // another user gets isgroupaware 1 and the extra postData flag.
                if (String.IsNullOrEmpty(inUserId) || inUserId == userID)
                {
                    mXML = "<getchangeseq>" +
                           "<token>" + tokenString + "</token>" +
                           "<scrip>" + etagString + "</scrip>" +
                           "<folderid>" + inFolderID + "</folderid>" +
                           "<isgroupaware>0</isgroupaware>" +
                       "</getchangeseq>";
                    responseXML = postData(SURL1.infoRelayURL + "/folder/getchangeseq/", mXML, true);
                }
                else
                {
                    mXML = "<getchangeseq>" +
                           "<token>" + tokenString + "</token>" +
                           "<scrip>" + etagString + "</scrip>" +
                           "<folderid>" + inFolderID + "</folderid>" +
                           "<isgroupaware>1</isgroupaware>" +
                       "</getchangeseq>";
                    responseXML = postData(SURL1.infoRelayURL + "/folder/getchangeseq/", mXML, true, true);
                }

                // Status 2 clears the token, as in the other requests.
                if (responseXML.IndexOf("<status>2</status>") != -1)
                {
                    CallApiStatus2OP();
                    xmlDoc = null;
                    tokenString = "";
                    return null;
                }
                else if (responseXML.IndexOf("<status>20</status>") != -1)
                {
                    logger.debugLog("ERROR", "getchangeseq: status 20");
                    CallApiStatusNeedResetPwd("20");
                    return "";
                }
                else if (responseXML.IndexOf("<status>22</status>") != -1)
                {
                    logger.debugLog("ERROR", "getchangeseq: status 22");
                    CallApiStatusNeedResetPwd("22");
                    return "";
                }
                else if (responseXML.IndexOf("<status>999</status>") != -1)
                {
                    logger.debugLog("ERROR", "getChangeSeq(): Unexcepted Network Error.");
                    xmlDoc = null;
                    return null;
                }
                else if (responseXML.IndexOf("<status>0</status>") == -1)
                {
                    xmlDoc = null;
                    return null;
                }
                else
                {
                    try
                    {
                        xmlDoc.LoadXml(responseXML);
                        XmlNodeList mainNode = xmlDoc.SelectNodes("getchangeseq");

                        etagString = mainNode.Item(0).SelectNodes("scrip").Item(0).InnerText;
                        rtn = mainNode.Item(0).SelectNodes("changeseq").Item(0).InnerText;


                        // Removing before adding replaces an existing entry, because Hashtable.Add
                        // throws when the key is already present.
                        if (ht.ContainsKey(inFolderID))
                        {
                            ht.Remove(inFolderID);
                        }
                                                                        
                        ht.Add(inFolderID, rtn);

                        return rtn;
                    }
                    catch
                    {
                        // A reply that claims status 0 but lacks getchangeseq, scrip or changeseq
                        // lands here and returns an empty string.
                        logger.debugLog("ERROR", "getChangeSeq: Unexcepted Error.");
                        return "";
                    }
                }
                #endregion
            }
            #endregion
        }
        /// <summary>
        /// Same request as the Hashtable overload, with four differences. The result goes into a
        /// StringDictionary. Statuses 20 and 22 return null instead of an empty string. Status 245
        /// removes the local collaboration rule for localPath. syncFromServer uses this overload to
        /// fill gaps in the getAllChangeSeq map.
        /// </summary>
        public String getChangeSeq(String inFolderID, String inUserId, ref StringDictionary ht, string localPath)
        {
            #region getChangeSeq
            String rtn = "";

            if (tokenString == "")
            {
                return null;
            }
            else
            {
                #region
                if (etagString == "")
                {
                    etagString = "system.new";
                }

                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.XmlResolver = null;

                String mXML;
                String responseXML;

                if (String.IsNullOrEmpty(inUserId) || inUserId == userID)
                {
                    mXML = "<getchangeseq>" +
                           "<token>" + tokenString + "</token>" +
                           "<scrip>" + etagString + "</scrip>" +
                           "<folderid>" + inFolderID + "</folderid>" +
                           "<isgroupaware>0</isgroupaware>" +
                       "</getchangeseq>";
                    responseXML = postData(SURL1.infoRelayURL + "/folder/getchangeseq/", mXML, true);
                }
                else
                {
                    mXML = "<getchangeseq>" +
                           "<token>" + tokenString + "</token>" +
                           "<scrip>" + etagString + "</scrip>" +
                           "<folderid>" + inFolderID + "</folderid>" +
                           "<isgroupaware>1</isgroupaware>" +
                       "</getchangeseq>";
                    responseXML = postData(SURL1.infoRelayURL + "/folder/getchangeseq/", mXML, true, true);
                }

                // The status checks run in order, and only the first match acts. Status 245 is
                // checked before 999 and before the generic non-zero case.
                if (responseXML.IndexOf("<status>2</status>") != -1)
                {
                    CallApiStatus2OP();
                    xmlDoc = null;
                    tokenString = "";
                    return null;
                }
                else if (responseXML.IndexOf("<status>20</status>") != -1)
                {
                    logger.debugLog("ERROR", "getchangeseq: status 20");
                    CallApiStatusNeedResetPwd("20");
                    return null;
                }
                else if (responseXML.IndexOf("<status>22</status>") != -1)
                {
                    logger.debugLog("ERROR", "getchangeseq: status 22");
                    CallApiStatusNeedResetPwd("22");
                    return null;
                }

                else if (responseXML.IndexOf("<status>245</status>") != -1)
                {
                    // For status 245 the registry rule matching localPath is deleted through
                    // ChangeNotExistCollaboration before null is returned.
                    ChangeNotExistCollaboration(localPath, strNotExist);
                    logger.debugLog("ERROR", "getChangeSeq(): 245 Error.change local folder name");
                    xmlDoc = null;
                    return null;
                
                }
                else if (responseXML.IndexOf("<status>999</status>") != -1)
                {
                    logger.debugLog("ERROR", "getChangeSeq(): Unexcepted Network Error.");
                    xmlDoc = null;
                    return null;
                }
                else if (responseXML.IndexOf("<status>0</status>") == -1)
                {
                    xmlDoc = null;
                    return null;
                }
                else
                {
                    try
                    {
                        xmlDoc.LoadXml(responseXML);
                        XmlNodeList mainNode = xmlDoc.SelectNodes("getchangeseq");

                        etagString = mainNode.Item(0).SelectNodes("scrip").Item(0).InnerText;
                        rtn = mainNode.Item(0).SelectNodes("changeseq").Item(0).InnerText;

                        // Because ht is the map syncFromServer got from getAllChangeSeq, this
                        // writes the fetched sequence back into it. StringDictionary.Add would
                        // throw on an existing key, hence the remove first.
                        if (ht.ContainsKey(inFolderID))
                        {
                            ht.Remove(inFolderID);
                        }

                        ht.Add(inFolderID, rtn);


                        return rtn;
                    }
                    catch
                    {
                        logger.debugLog("ERROR", "getChangeSeq: Unexcepted Error.");
                        return "";
                    }
                }
                #endregion
            }
            #endregion
        }
        /// <summary>
        /// Writes one named string into the user's BackupSetting registry key and closes the key.
        /// getAllChangeSeq uses it for SyncScanInterval.
        /// </summary>
        private void setBackupSettingValue(String name, String value)
        {
            #region setBackupSettingValue
            RegistryKey mainKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\BackupSetting"));

            mainKey.SetValue(name, value);

            mainKey.Close();
            #endregion
        }
        /// <summary>
        /// Thin accessors over the mirror-value store. The presentation mark is kept under
        /// "PRESENTATION" and a folder ID under "FOLDER_ID", both keyed by full path.
        /// </summary>
        private String getPresentation(String fileFullPath)
        {
            return getMirrorValue("PRESENTATION", fileFullPath);
        }
        private String getFolderID(String folderFullPath)
        {
            return getMirrorValue("FOLDER_ID", folderFullPath);
        }
        private String setPresentation(String fileFullPath, String presentation, bool isBackup)
        {
            return setMirrorValue("PRESENTATION", fileFullPath, presentation);
        }
        /// <summary>
        /// Walks a folder tree depth-first and gives every item a presentation mark of "0". Files
        /// that already have any non-empty mark keep it. The starting path itself is always
        /// overwritten with "0", even when it is a file.
        /// </summary>
        public void presetPresentation(String path, bool isBackup)
        {
            #region presetPresentation
            try
            {
                logger.debugLog("INFO", "presetPresentation :" + path);

                // The root is reset before its children, so a folder that was marked earlier goes
                // back to "0" while files already marked keep their value.
                setMirrorValue("PRESENTATION", path, "0");

                if (Directory.Exists(path))
                {
                    string[] fileList = SystemIODirectoryGetFiles(path, "*.*");
                    string[] folderList = SystemIODirectoryGetDirectories(path, "*");

                    for (int i = 0; i < fileList.Length; i++)
                    {
                        // Only files with no mark at all get "0", so files already marked "1" are
                        // not downgraded.
                        if (getMirrorValue("PRESENTATION", fileList[i]) == "")
                        {
                            setMirrorValue("PRESENTATION", fileList[i], "0");
                        }
                    }

                    for (int i = 0; i < folderList.Length; i++)
                    {
                        // Subfolders on the exclude list are not entered, so nothing below them is
                        // preset. Their files are still handled when they sit directly in a
                        // visited folder.
                        if (!isInExcludeList(folderList[i], isBackup))
                        {
                            presetPresentation(folderList[i], isBackup);
                        }
                    }
                }
            }
            catch (Exception exception)
            {
                // An exception ends only the current level. A parent's loop keeps going because
                // each recursive call catches its own exceptions.
                logger.debugLog("ERROR", "program error, message = " + exception.Message + ", stack trace = " + exception.StackTrace);
            }
            #endregion
        }
        /// <summary>
        /// Sets a presentation mark and, where allowed, passes it up through the containing
        /// folders. It returns the last setPresentation result, or "GetDirectoryName
        /// PathTooLongException" when a path is too long.
        /// </summary>
        private String changePresentation(String fileFullPath, String presentation, bool isBackup, bool SkipChildCheck)
        {
            #region changePresentation
            if (ShowAllLog)
            {
                logger.debugLog("INFO", "changePresentation start:" + fileFullPath + "," + presentation);
            }

            String rtn = "";

            try
            {
                bool doDeep = false;
                bool doChange = true;
                bool changeSelf = true;

                // With SkipChildCheck true the path itself is marked directly. With it false
                // nothing is marked unless presentation is "1" and the path is an existing folder;
                // then the folder's mark depends on its children.
                if (!SkipChildCheck)
                {
                    changeSelf = false;

                    if (presentation == "1" && Directory.Exists(fileFullPath))
                    {
                        if (ShowAllLog)
                        {
                            logger.debugLog("INFO", "changePresentation is Folder:" + fileFullPath);
                        }

                        string[] fileList = SystemIODirectoryGetFiles(fileFullPath, "*.*");
                        string[] folderList = SystemIODirectoryGetDirectories(fileFullPath, "*");

                        if (ShowAllLog)
                        {
                            logger.debugLog("INFO", "changePresentation Folder - fileList:" + fileFullPath);
                        }

                        for (int i = 0; i < fileList.Length; i++)
                        {
                            // Children on the exclude list and the path itself are ignored. Any
                            // other file or subfolder without mark "1" blocks the change.
                            // Comparing in lower case makes the self-check case-insensitive.
                            if (!isInExcludeList(fileList[i], isBackup) && fileList[i].ToLower() != fileFullPath.ToLower() && getPresentation(fileList[i]) != "1")
                            {
                                doChange = false;
                                break;
                            }
                        }

                        if (ShowAllLog)
                        {
                            logger.debugLog("INFO", "changePresentation Folder - folderList:" + fileFullPath);
                        }

                        for (int i = 0; i < folderList.Length; i++)
                        {
                            if (!isInExcludeList(folderList[i], isBackup) && folderList[i].ToLower() != fileFullPath.ToLower() && getPresentation(folderList[i]) != "1")
                            {
                                doChange = false;
                                break;
                            }
                        }

                        // Only a folder whose counted children all carry "1" gets "1". Because
                        // doChange also guards the upward step later, a "0" never climbs further.
                        if (doChange)
                        {
                            if (ShowAllLog)
                            {
                                logger.debugLog("INFO", "changePresentation Folder - doChange true:" + fileFullPath);
                            }
                            rtn = setPresentation(fileFullPath, presentation, isBackup);
                            refreshExplore(fileFullPath);
                            if (ShowAllLog)
                            {
                                logger.debugLog("INFO", "changePresentation Folder - doChange true end  " + rtn + " :" + fileFullPath);
                            }
                        }
                        else
                        {
                            if (ShowAllLog)
                            {
                                logger.debugLog("INFO", "changePresentation Folder - doChange false,presentation:" + presentation + ",  " + fileFullPath);
                            }
                            // A folder with at least one unmarked child is forced to "0", even
                            // though the requested mark was "1".
                            rtn = setPresentation(fileFullPath, "0", isBackup);
                            refreshExplore(fileFullPath);
                            if (ShowAllLog)
                            {
                                logger.debugLog("INFO", "changePresentation Folder - doChange false end:" + fileFullPath);
                            }
                        }
                    }
                }

                // changeSelf is true only when SkipChildCheck is true, so in child-check mode a
                // file is never marked here; only its containing folders are re-evaluated.
                if (changeSelf)
                {
                    if (ShowAllLog)
                    {
                        logger.debugLog("INFO", "changePresentation File :" + fileFullPath);
                    }
                    rtn = setPresentation(fileFullPath, presentation, isBackup);
                    if (ShowAllLog)
                    {
                        logger.debugLog("INFO", "changePresentation File 1 " + rtn + ":" + fileFullPath);
                    }
                    refreshExplore(fileFullPath);
                    if (ShowAllLog)
                    {
                        logger.debugLog("INFO", "changePresentation File end:" + fileFullPath);
                    }
                }

                try
                {
                    // The upward step is allowed only while the directory name of the path still
                    // starts with the main sync folder, a special folder or a backup folder. The
                    // comparison is a case-insensitive prefix match.
                    if (SystemIODirectoryGetName(fileFullPath).ToLower().StartsWith(mainSyncFolderPath.ToLower()))
                    {
                        doDeep = true;
                    }
                }
                catch (PathTooLongException ex)
                {
                    logger.debugLog("ERROR", "changePresentation GetDirectoryName PathTooLongException Error:" + ex.Message);
                    rtn = "GetDirectoryName PathTooLongException";
                    return rtn;
                }

                if (ShowAllLog)
                {
                    logger.debugLog("INFO", "changePresentation 1:" + fileFullPath);
                }

                // Each special and backup folder is checked the same way. The first match is
                // enough, so the loop stops there.
                for (int i = 0; i < specialFolderListCount; i++)
                {
                    try
                    {
                        if (SystemIODirectoryGetName(fileFullPath).ToLower().StartsWith(specialFolderLocalPathList[i].ToLower()))
                        {
                            doDeep = true;
                            break;
                        }
                    }
                    catch (PathTooLongException ex)
                    {
                        logger.debugLog("ERROR", "changePresentation GetDirectoryName PathTooLongException Error:" + ex.Message);
                        rtn = "GetDirectoryName PathTooLongException";
                        return rtn;
                    }
                }

                if (ShowAllLog)
                {
                    logger.debugLog("INFO", "changePresentation 2:" + fileFullPath);
                }

                for (int i = 0; i < backupFolderListCount; i++)
                {
                    try
                    {
                        if (SystemIODirectoryGetName(fileFullPath).ToLower().StartsWith(backupFolderLocalPathList[i].ToLower()))
                        {
                            doDeep = true;
                            break;
                        }
                    }
                    catch (PathTooLongException ex)
                    {
                        logger.debugLog("ERROR", "changePresentation GetDirectoryName PathTooLongException Error:" + ex.Message);
                        rtn = "GetDirectoryName PathTooLongException";
                        return rtn;
                    }
                }

                if (ShowAllLog)
                {
                    logger.debugLog("INFO", "changePresentation 3:doDeep-" + doDeep.ToString() + ",doChange-" + doChange.ToString() + ",   " + fileFullPath);
                }

                // Example: presentation "1", SkipChildCheck false, file C:\Sync\A\f.txt, main sync
                // path C:\Sync. The file itself is not marked. The directory name C:\Sync\A starts
                // with C:\Sync, so the call repeats for C:\Sync\A, which gets "1" if all its
                // counted children have "1". It then repeats for C:\Sync, and stops there because
                // C:\ does not start with C:\Sync.
                if (doDeep && doChange)
                {
                    try
                    {
                        // The upward call is made only when rtn is still empty. A non-empty
                        // setPresentation result stops the climb at this level.
                        if (rtn.Length <= 0)
                        {
                            rtn = changePresentation(SystemIODirectoryGetName(fileFullPath), presentation, isBackup, SkipChildCheck);
                            if (ShowAllLog)
                            {
                                logger.debugLog("INFO", "changePresentation 3-1:" + rtn + ",   " + fileFullPath);
                            }
                        }
                    }
                    catch (PathTooLongException ex)
                    {
                        logger.debugLog("ERROR", "changePresentation GetDirectoryName PathTooLongException Error:" + ex.Message);
                        rtn = "GetDirectoryName PathTooLongException";
                        return rtn;
                    }

                    if (ShowAllLog)
                    {
                        logger.debugLog("INFO", "changePresentation 4:" + fileFullPath);
                    }
                }
            }
            catch (Exception exception)
            {
                logger.debugLog("ERROR", "program error, message = " + exception.Message + ", stack trace = " + exception.StackTrace);
            }

            if (ShowAllLog)
            {
                logger.debugLog("INFO", "changePresentation 5:" + fileFullPath);
            }

            return rtn;
            #endregion
        }
        /// <summary>
        /// Tells the Windows shell through SHChangeNotify that the item at this path was updated,
        /// so Explorer redraws it and its overlay. Any error is ignored, because the refresh is
        /// only cosmetic.
        /// </summary>
        public static void refreshExplore(String path)
        {
            try
            {
                SHChangeNotify(HChangeNotifyEventID.SHCNE_UPDATEITEM, HChangeNotifyFlags.SHCNF_PATHW, path, IntPtr.Zero);
            }
            catch
            {
            }
        }
        /// <summary>
        /// Runs one full server-to-local pass. It loads the selective-sync rules, takes all change
        /// sequences, downloads the main sync folder and each readable special folder whose
        /// sequence changed, then saves the sequences and the sync times. A pass already marked as
        /// running causes an immediate return.
        /// </summary>
        public void syncFromServer(bool clearRegProblemFiles)
        {
            #region syncFromServer
            // 如果clearRegProblemFiles = true, 把前一次syncScan中處理未完成的檔案刪掉
            if (clearRegProblemFiles)
            {
                // The problem-file records left by an unfinished sync scan and by an unfinished
                // sync-from-server are both cleared before any other check, even if this run then
                // returns early.
                this.deleteProblemFiles(ProblemFilesType.sync_scan_local);
                this.deleteProblemFiles(ProblemFilesType.sync_from_server);
            }
            logger.debugLog("INFO", "syncFromServer start");

            // When sync is disabled, the run ends before any flag, status or registry rule is
            // touched.
            if (getDisableSync())
            {
                logger.debugLog("INFO", "syncFromServer end(DisableSync)");
                return;
            }

            // The flag is set inside the lock and cleared at the end of it. A caller that finds it
            // set returns at once instead of waiting for the lock and starting a second pass.
            if (syncFromServer_Locking)
            {
                logger.debugLog("INFO", "syncFromServer locking,pass this one");
                return;
            }

            lock (locker1)
            {
                syncFromServer_Locking = true;
                try
                {
                    // The team folder ID is read once from the current user's BackupSetting value
                    // MyTeamFolderID. A missing value gives "", so the read is tried again on the
                    // next run.
                    if (String.IsNullOrEmpty(this.TeamFolderID))
                    {
                        String tUserID = getCurrentUser();
                        RegistryKey mainKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + tUserID + "\\BackupSetting"));

                        this.TeamFolderID = (String)mainKey.GetValue("MyTeamFolderID", "");
                    }

                    if (SelectiveSyncRule == null)
                    {
                        SelectiveSyncRule = new Hashtable();
                    }

                    try
                    {
                        // The unsynced-folder rule set is rebuilt on every run from the value
                        // names of the UnSyncRule key, in lower case. Any registry error leaves it
                        // empty or partly filled for this run and is only logged.
                        this.SelectiveSyncRule.Clear();
                        RegistryKey unSyncKey = this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + this.userID + "\\BackupRule\\UnSyncRule"));
                        string[] valueNames = unSyncKey.GetValueNames();

                        if (valueNames != null && valueNames.Count<string>() != 0)
                        {
                            for (int i = 0; i < valueNames.Length; i++)
                            {
                                string tValueName = "";
                                tValueName = valueNames[i].ToLower(CultureInfo.CurrentCulture);
                                this.SelectiveSyncRule.Add(tValueName, "");
                            }
                        }
                        unSyncKey.Close();
                        unSyncKey = null;
                    }
                    catch (Exception ex)
                    {
                        logger.debugLog("ERROR", "syncFromServer err6:" + ex.Message);
                    }

                    try
                    {
                        // The team rule set is loaded only while it is still null. Later runs keep
                        // the first load even if UnSyncTeamRule changes in the registry.
                        if (this.SelectiveTeamRule == null)
                        {
                            this.SelectiveTeamRule = new Hashtable();
                            RegistryKey unSyncKey = this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + this.userID + "\\BackupRule\\UnSyncTeamRule"));
                            string[] valueNames = unSyncKey.GetValueNames();
                            if (valueNames != null && valueNames.Count<string>() != 0)
                            {
                                for (int i = 0; i < valueNames.Length; i++)
                                {
                                    this.SelectiveTeamRule.Add(valueNames[i].ToLower(CultureInfo.CurrentCulture), "");
                                }
                            }
                            unSyncKey.Close();
                            unSyncKey = null;
                        }
                    }
                    catch (Exception ex)
                    {
                        logger.debugLog("ERROR", "syncFromServer err10:" + ex.Message);
                    }

                    // The in-process flag and SyncScanStatus "1" mark the scan as running. Every
                    // exit below that does not throw puts both back.
                    syncFromServerinProcess = true;
                    this.setStatus("SyncScanStatus", "1");

                    // The saved sequences are reloaded before the server map is fetched, so the
                    // comparisons below use the last persisted values.
                    this.loadChangeSeq();

                    StringDictionary ht = this.getAllChangeSeq();
                    // A null map means the request failed. Nothing is downloaded, the scan status
                    // is reset, and the times and saved sequences are left untouched.
                    if (ht == null)
                    {
                        this.logger.debugLog("INFO", "syncFromServer ht == null!");
                        this.setStatus("SyncScanStatus", "0");
                        syncFromServerinProcess = false;
                    }
                    else
                    {
                        // With mainSyncFolder set to the marker value, the main folder is skipped
                        // and only the special folders are processed.
                        if (this.mainSyncFolder == "DO_NOT_APPLY")
                        {
                            this.logger.debugLog("INFO", "syncFromServer mainSyncFolder == DO_NOT_APPLY!");
                        }
                        else
                        {
                            // The main folder ID is looked up only while it is still empty. It is
                            // kept, and registered through setChangeSeq, only when the lookup
                            // returns a numeric string.
                            if (String.IsNullOrEmpty(this.mainSyncFolderID))
                            {
                                String tempSyncFolderID = this.getMySyncFolderID();

                                if (this.IsNumeric(tempSyncFolderID))
                                {
                                    this.mainSyncFolderID = tempSyncFolderID;
                                    this.setChangeSeq(this.mainSyncFolderID, this.mainSyncFolder);
                                }
                            }

                            string tempSeq = ht[this.mainSyncFolderID];
                            logger.debugLog("INFO", "tempSeq :" + tempSeq);

                            logger.debugLog("INFO", "currentChangeSeq :" + currentChangeSeq);
                            logger.debugLog("INFO", "lastChangeSeq :" + lastChangeSeq);
                            // A sequence equal to "NETWORK_ERROR" leaves both currentChangeSeq and
                            // lastChangeSeq unchanged for this run.
                            if (tempSeq == "NETWORK_ERROR")
                            {
                                logger.debugLog("INFO", "tempSeq = NETWORK_ERROR! ");
                            }
                            else
                            {
                                this.currentChangeSeq = tempSeq;
                                // Example: last "15", current "17" means a download. If it returns
                                // "0", last becomes "17", and the next run with "17" on both sides
                                // skips the folder. An empty value on either side always forces a
                                // download.
                                if (this.lastChangeSeq != this.currentChangeSeq || String.IsNullOrEmpty(currentChangeSeq) || String.IsNullOrEmpty(lastChangeSeq))
                                {
                                    logger.debugLog("INFO", "change sequence modified, need sync! " + this.mainSyncFolderPath);

                                    if (!Directory.Exists(mainSyncFolderPath))
                                    {
                                        System.IO.Directory.CreateDirectory(mainSyncFolderPath);
                                    }
                                    string rtn = this.downloadFolder(mainSyncFolderPath, mainSyncFolderID, "", "FF", 0, "");
                                    // Any result other than "0" empties lastChangeSeq, so the next
                                    // run downloads again whatever the server sequence is.
                                    if (rtn == "0")
                                    {
                                        logger.debugLog("INFO", "rtn is 0");
                                        this.lastChangeSeq = this.currentChangeSeq;
                                    }
                                    else
                                    {
                                        logger.debugLog("INFO", "rtn:" + rtn);
                                        this.lastChangeSeq = "";
                                    }
                                }
                                else if (this.ShowAllLog)
                                {
                                    logger.debugLog("INFO", "lastChangeSeq != currentChangeSeq || currentChangeSeq == NULL , Else");
                                }
                            }
                        }
                        if (this.ShowAllLog)
                        {
                            logger.debugLog("INFO", "syncFromServer 19");
                        }


                        try
                        {
                            // Each special folder is handled on its own. The inner catch swallows
                            // a folder's exception and moves on to the next index.
                            for (int i = 0; i < this.specialFolderListCount; i++)
                            {
                                try
                                {
                                    logger.debugLog("INFO", "Sync From Server:" + this.specialFolderDisplayList[i]);

                                    // Entries with a null, empty or all-blank display name are
                                    // skipped.
                                    if (string.IsNullOrEmpty(this.specialFolderDisplayList[i]))
                                    {
                                        continue;
                                    }

                                    if (this.specialFolderDisplayList[i].Trim() == "")
                                    {
                                        continue;
                                    }

                                    if (ht == null)
                                    {
                                        logger.debugLog("INFO", "ht == null!");
                                        continue;
                                    }

                                    // A folder missing from the server map gives null here, which
                                    // the readable branch below then fills with a single-folder
                                    // request.
                                    string tempSeq = ht[this.specialFolderIDList[i]];

                                    // Read permission comes from the folder's privilege string and
                                    // owner. A folder that is not readable does not just skip
                                    // itself; it ends the whole run.
                                    if (GetRightFromPrivilege(this.specialFolderPrivilegeList[i], this.specialFolderUserIDList[i]).CanRead)
                                    {
                                        if (string.IsNullOrEmpty(tempSeq))
                                        {
                                            // The single-folder request also writes the fetched
                                            // sequence into ht and may remove a collaboration rule
                                            // on status 245. Its result can be null or "", which
                                            // counts as changed below.
                                            tempSeq = this.getChangeSeq(this.specialFolderIDList[i], this.specialFolderUserIDList[i], ref ht, this.specialFolderLocalPathList[i]);
                                        }
                                    }
                                    else
                                    {
                                        // This early return leaves the lock without reaching the
                                        // resets after the try. The flags are therefore cleared
                                        // here, and no sequences or times are saved for this run.
                                        tempSeq = "";
                                        logger.debugLog("ERROR", "Sync From Server CanRead:false");
                                        this.setStatus("SyncScanStatus", "0");
                                        syncFromServerinProcess = false;
                                        dropSyncFromServer = false;
                                        syncFromServer_Locking = false;
                                        return;
                                    }

                                    if (tempSeq != "NETWORK_ERROR")
                                    {
                                        string tempSeq2 = "";

                                        tempSeq2 = tempSeq;
                                        // A folder is downloaded when its saved sequence differs
                                        // from the fetched one or the fetched one is empty.
                                        if (specialFolderLastChangeSeq[i] != tempSeq2 || tempSeq2 == "")
                                        {
                                            logger.debugLog("INFO", "change sequence modified, need sync! " + this.specialFolderDisplayList[i]);
                                            String rtn = "";
                                            // The team branch and the collaboration branch both
                                            // create the local folder when it is missing and call
                                            // downloadFolder with the same arguments. They differ
                                            // only in their log text.
                                            if (this.specialFolderIDList[i] == this.TeamFolderID && !string.IsNullOrEmpty(this.TeamFolderID))
                                            {
                                                logger.debugLog("INFO", "syncFromServer Team downloadFolder:" + this.specialFolderLocalPathList[i]);
                                                if (!System.IO.Directory.Exists(this.specialFolderLocalPathList[i]))
                                                {
                                                    logger.debugLog("INFO", "syncFromServer Team create folder:" + this.specialFolderLocalPathList[i]);
                                                    System.IO.Directory.CreateDirectory(this.specialFolderLocalPathList[i]);
                                                }

                                                rtn = this.downloadFolder(this.specialFolderLocalPathList[i], this.specialFolderIDList[i], this.specialFolderUserIDList[i], this.specialFolderPrivilegeList[i]
                                                         , this.specialFolderFileSizeLimitList[i], this.specialFolderExtList[i]);
                                            }
                                            else
                                            {
                                                logger.debugLog("INFO", "syncFromServer Collaboration downloadFolder:" + this.specialFolderLocalPathList[i]);
                                                if (!System.IO.Directory.Exists(this.specialFolderLocalPathList[i]))
                                                {
                                                    logger.debugLog("INFO", "syncFromServer Collaboration create folder:" + this.specialFolderLocalPathList[i]);
                                                    System.IO.Directory.CreateDirectory(this.specialFolderLocalPathList[i]);
                                                }
                                                rtn = this.downloadFolder(this.specialFolderLocalPathList[i], this.specialFolderIDList[i], this.specialFolderUserIDList[i], this.specialFolderPrivilegeList[i]
                                                       , this.specialFolderFileSizeLimitList[i], this.specialFolderExtList[i]);
                                            }
                                            // After a failed download the saved sequence becomes
                                            // "0", so the next run compares against "0" and
                                            // downloads again unless the server also reports "0".
                                            if (rtn != "0")
                                            {
                                                this.specialFolderLastChangeSeq[i] = "0";
                                            }
                                            else
                                            {
                                                this.specialFolderLastChangeSeq[i] = tempSeq2;
                                            }
                                        }
                                    }
                                }
                                catch { }

                            }

                        }
                        catch
                        {
                        }

                        if (this.ShowAllLog)
                        {
                            logger.debugLog("INFO", "syncFromServer 20");
                        }
                        // saveChangeSeq and the status and time updates below run only on the path
                        // where the server map was received.
                        this.saveChangeSeq();

                        ht = null;

                        this.setStatus("SyncScanStatus", "0");
                        // Both the sync-from-server time and the general sync time are stamped
                        // together at the end of a completed pass.
                        this.setLastProcessingTime("LastSyncFromServerTime");
                        this.setLastProcessingTime("LastSyncTime");
                        if (this.ShowAllLog)
                        {
                            logger.debugLog("INFO", "syncFromServer 21");
                        }
                        // A drop request raised during the pass resets the main folder's change
                        // sequence through resetMySyncFolderChangeSeq, then the request flag is
                        // cleared.
                        if (this.dropSyncFromServer)
                        {
                            resetMySyncFolderChangeSeq();
                        }
                        syncFromServerinProcess = false;
                        dropSyncFromServer = false;
                        if (this.ShowAllLog)
                        {
                            logger.debugLog("INFO", "syncFromServer 22");
                        }
                    }
                }
                catch (Exception exception)
                {
                    logger.debugLog("ERROR", "program error, message = " + exception.Message + ", stack trace = " + exception.StackTrace);
                }

                // These resets run after the normal path, after a caught exception and after a
                // null map alike. Only the unreadable-folder return skips them and clears the
                // flags itself.
                dropSyncFromServer = false;
                syncFromServer_Locking = false;
            }
            logger.debugLog("INFO", "syncFromServer end");
            #endregion
        }

        /// <summary>
        /// Stores the local file-system change flag as a string in the user's BackupSetting key.
        /// </summary>
        private void setLocalFileSystemChangeFlag(String value)
        {
            #region setLocalFileSystemChangeFlag
            RegistryKey syncStatKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\BackupSetting"));

            syncStatKey.SetValue("LocalFileSystemChange", value);

            syncStatKey.Close();
            #endregion
        }
        /// <summary>
        /// Reads the local file-system change flag back. It returns null when the value is absent,
        /// since GetValue gives null and the cast keeps it.
        /// </summary>
        private String getLocalFileSystemChangeFlag()
        {
            #region getLocalFileSystemChangeFlag
            String rtnValue = "";

            RegistryKey syncStatKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\BackupSetting"));

            rtnValue = (String)syncStatKey.GetValue("LocalFileSystemChange");

            syncStatKey.Close();

            return rtnValue;
            #endregion
        }
        /// <summary>
        /// Stamps the current local time under the given name in the user's Stat key. A failure is
        /// logged and ignored.
        /// </summary>
        private void setLastProcessingTime(String name)
        {
            #region setLastProcessingTime
            try
            {
                RegistryKey syncStatKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\Stat"));

                // RegistryKey.SetValue stores a DateTime as a string made with ToString, so the
                // saved text follows the current culture's date format.
                syncStatKey.SetValue(name, DateTime.Now);

                syncStatKey.Close();
            }
            catch (Exception exception)
            {
                logger.debugLog("ERROR", "program error, message = " + exception.Message + ", stack trace = " + exception.StackTrace);
            }
            #endregion
        }
        /// <summary>
        /// Writes the main folder's lastChangeSeq under "MySyncFolder" and one value per special
        /// folder, named by its display name, into the ChangeSeq key. Null sequences are written as
        /// empty strings, which forces a download on the next comparison.
        /// </summary>
        private void saveChangeSeq()
        {
            #region saveChangeSeq
            try
            {
                RegistryKey syncStatKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\ChangeSeq"), RegistryKeyPermissionCheck.ReadWriteSubTree);

                if (lastChangeSeq != null)
                {
                    syncStatKey.SetValue("MySyncFolder", lastChangeSeq);
                }
                else
                {
                    syncStatKey.SetValue("MySyncFolder", "");
                }


                for (int i = 0; i < specialFolderListCount; i++)
                {

                    if (specialFolderLastChangeSeq[i] != null)
                    {
                        // Values are keyed by display name rather than folder ID, so two special
                        // folders with the same display name share one registry value, and the
                        // later index wins.
                        syncStatKey.SetValue(specialFolderDisplayList[i], specialFolderLastChangeSeq[i]);
                    }
                    else
                    {
                        syncStatKey.SetValue(specialFolderDisplayList[i], "");
                    }
                }
                syncStatKey.Close();
                syncStatKey = null;
            }
            catch (Exception exception)
            {
                logger.debugLog("ERROR", "program error, message = " + exception.Message + ", stack trace = " + exception.StackTrace);
            }
            #endregion
        }
        /// <summary>
        /// Returns the server's current change sequence for the main sync folder. It returns "-1"
        /// when the main folder is set to the marker value or when anything throws, and null when
        /// the server map has no entry for the ID.
        /// </summary>
        public string getMySyncFolderChangeSeq()
        {
            #region getMySyncFolderChangeSeq
            try
            {
                // The map is requested even when "-1" is returned just after, so the etag and the
                // SyncScanInterval setting are still updated.
                StringDictionary ht = getAllChangeSeq();

                if(mainSyncFolder == "DO_NOT_APPLY")
                    return "-1";

                if(mainSyncFolderID == "")
                {
                    String tempSyncFolderID = getMySyncFolderID();

                    if(IsNumeric(tempSyncFolderID))
                    {
                        this.mainSyncFolderID = tempSyncFolderID;
                    }
                }

                // A null map throws here and becomes "-1" through the catch. A null folder ID also
                // throws, because StringDictionary rejects null keys.
                return ht[this.mainSyncFolderID];
            }
            catch { return "-1"; }
            #endregion
        }
        /// <summary>
        /// Builds the local folder name for a collaboration entry from the raw name, an underscore
        /// and the user ID, plus whatever the alias adds beyond the raw name.
        /// </summary>
        private String Collaboration_GetLoaclCollaborationFolderName(String inAlias, String RawEntryName, String UserID)
        {
            try
            {
                if (String.IsNullOrEmpty(inAlias))        // 若inAlias 是 null
                {
                    return RawEntryName + "_" + UserID;   // 未改名，傳回原名_UserID
                }

                if (inAlias == RawEntryName)       // 若未改名，傳回原名_UserID
                {
                    return RawEntryName + "_" + UserID;
                }
                // Example: raw "Docs", user "u1", alias "Docs (2)". Removing "Docs" leaves " (2)",
                // so the result is "Docs_u1 (2)". With alias "Team" nothing is removed, and the
                // result is "Docs_u1Team".
                return RawEntryName + "_" + UserID + inAlias.Replace(RawEntryName, "");
            }
            catch
            {
                // An empty RawEntryName makes Replace throw, and the fallback then returns just
                // "_" followed by the user ID.
                return RawEntryName + "_" + UserID;
            }

        }
        /// <summary>
        /// Deletes the CollaborationRule registry values whose eleventh ';'-separated field equals
        /// the part of localPath after the collaboration root, compared case-insensitively. Any
        /// exception ends the method silently, so values already deleted stay deleted.
        /// </summary>
        private void ChangeNotExistCollaboration(string localPath, string strNotExist)
        {
            try
            {

                for (int i = 0; i < specialFolderListCount; i++)
                {
                    // The work is done only when localPath begins with the collaboration root,
                    // compared in lower case. The loop index matters only for the special-folder
                    // prefix test further down.
                    if (localPath.ToLower(CultureInfo.CurrentCulture).IndexOf(mainLocalCollaborationPath().ToLower(CultureInfo.CurrentCulture)) == 0)
                    {
                        string displayPath = "";

                        // Example: root "D:\Collab" and path "D:\Collab\Docs_u1\Sub" give
                        // "\Docs_u1\Sub". The cut keeps everything from the first backslash on, so
                        // a leading backslash stays and a root written with its trailing backslash
                        // leaves "\Sub". Replace here is case-sensitive, unlike the prefix test.
                        displayPath = localPath.Replace(mainLocalCollaborationPath(), "");
                        if (displayPath.IndexOf(@"\") >= 0)
                            displayPath = displayPath.Substring(displayPath.IndexOf(@"\"));

                        // The rule key is scanned only for special folders whose local path is a
                        // prefix of localPath. A path under two such folders scans it twice.
                        if (localPath.ToLower(CultureInfo.CurrentCulture).IndexOf(specialFolderLocalPathList[i].ToLower(CultureInfo.CurrentCulture)) == 0)
                        {
                            RegistryKey syncRegKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\BackupSetting\\SyncRule\\CollaborationRule"));

                            string[] valueNames = syncRegKey.GetValueNames();

                            if (valueNames.Length != 0)
                            {
                                for (int k = 0; k <= valueNames.Length - 1; k++)
                                {
                                    string strDisplayPath = (string)syncRegKey.GetValue(valueNames[k]);

                                    if (strDisplayPath == "")
                                        continue;

                                    if (valueNames[k] == "")
                                        continue;

                                    String[] tempValue = strDisplayPath.Split(';');

                                    // Fields are indexed from zero, so index 10 is the eleventh
                                    // field. Values with ten or fewer fields never match.
                                    if (tempValue.Length > 10 && tempValue[10].ToLower(CultureInfo.CurrentCulture) == displayPath.ToLower(CultureInfo.CurrentCulture))
                                    {
                                        // Deleting inside the loop is possible because valueNames
                                        // is an array taken before the loop, so the deletions
                                        // don't disturb the iteration.
                                        syncRegKey.DeleteValue(valueNames[k]);
                                        logger.debugLog("INFO", "ChangeNotExistCollaboration:" + tempValue[10]);
                                    }
                                }
                            }

                        }
                    }
                }
            }
            catch { }
        }

    }
}
