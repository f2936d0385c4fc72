/*
 * Mirrors local file-system events to a cloud server for a sync and backup client. Deletes and
 * renames look up the item's server ID in a mirror store with getMirrorValue, check the stop
 * flags, call the server, and then update mirror values, presentation state, rule statistics and
 * history. triggerProcess uploads the changed file or folder named by the triggerfullPath,
 * triggerBackupStatus and isBackupNowItem fields, so those fields must be set before it runs. It
 * picks a lock object per folder category, stores it in currentLocker, and clears it on exit.
 * Registry helpers read and write a disable flag and post notification messages; deleteProcess and
 * renameProcess reset dropSyncFromServer to false on each of their return paths.
 */
using System;
using System.Text;
using log4net;
using System.IO;
using System.Threading;
using Obsaza.Utility;
using Microsoft.Win32;
using System.Runtime.InteropServices;

namespace RalvoRio.Yostore
{
    partial class BulkProcess
    {
        /// <summary>
        /// Chooses the folder or file path by whether the mirror holds a FOLDER_ID for the path. It
        /// sends the server delete with the stored ID and the user ID taken from the path, then
        /// records OK or Fail in history. On failure the item stays marked for a later attempt
        /// through its presentation values and the offline event counter.
        /// </summary>
        public void deleteProcess(string path, bool isBackup)
        {
            logger.debugLog("INFO", "deleteProcess start:" + path);

            // Taken from the local path before anything else, so the server call targets the
            // account that owns the special folder containing the item.
            string specialFolderUserId = GetspecialFolderUerId(path);

            string tt;

            {

                // A non-empty FOLDER_ID marks the path as a folder; every other path, including
                // one with no mirror entry at all, goes to the file branch.
                if (getMirrorValue("FOLDER_ID", path) != "")
                {
                    logger.debugLog("INFO", "delete a folder");
                    tt = getMirrorValue("FOLDER_ID", path);

                    if (tt == "")
                    {
                        logger.debugLog("INFO", "delete server folder pass,no Mirror FOLDER ID");
                        dropSyncFromServer = false;
                        return;
                    }

                    // The server delete only runs when deleteMirror returns "1". With any other
                    // result nothing more happens here, and the method just resets
                    // dropSyncFromServer at its end.
                    if (deleteMirror(path) == "1")
                    {
                        // These stop checks run after the local mirror has already been removed,
                        // so a dropped delete leaves no mirror entry behind.
                        if (isStopOpNow(isBackup))
                        {
                            logger.debugLog("INFO", "deleteProcess dropped");
                            dropSyncFromServer = false;
                            return;
                        }

                        if (dropDeleteProcess)
                        {
                            logger.debugLog("INFO", "dropDeleteProcess is true, deleteProcess dropped");
                            dropSyncFromServer = false;
                            return;
                        }

                        #region SyncFromServer Process的時候的delete動作

                        // While a sync-from-server pass is running, the delete is queued instead
                        // of sent. The path, stripped of one trailing backslash, keys both
                        // tempDeleteEventPath (current ticks) and tempDeletePathID (folder ID).
                        // For example, "C:\A\B\" is stored as "C:\A\B".
                        if (syncFromServerinProcess)
                        {
                            if (path.EndsWith(@"\"))
                            {
                                path = path.Substring(0, path.LastIndexOf(@"\"));
                            }
                            tempDeleteEventPath.Add(path, DateTime.Now.Ticks);
                            tempDeletePathID.Add(path, tt);
                            logger.debugLog("INFO", "syncFromServerinProcess is true, deleteProcess dropped");
                            dropSyncFromServer = false;
                            return;
                        }

                        #endregion

                        logger.debugLog("INFO", "modify presentation ok");

                        // On success, DeleteFitemChangeMirrorValue is called with false for a
                        // folder, whereas the file branch passes true.
                        if (deleteFolderFile("FOLDER", tt, isBackup, specialFolderUserId))
                        {
                            logger.debugLog("INFO", "delete cloud folder ok");
                            DeleteFitemChangeMirrorValue(false, path, "deleteProcess");
                            logger.addHistory("delete:" + path, "OK", isBackup);
                        }
                        else
                        {
                            // On failure the offline event counter is raised and every parent gets
                            // PRESENTATION "0", while the item itself gets "1".
                            OBPD.EventInOffLine++;
                            SetAllParentPRESENTATION(path, "0");
                            setMirrorValue("PRESENTATION", path, "1");
                            logger.debugLog("INFO", "delete fail");
                            logger.addHistory("delete:" + path, "Fail", isBackup);
                        }
                    }
                }
                else
                {
                    logger.debugLog("INFO", "delete a file");
                    // triggerProcess sets FILE_STAT2 to "1" when it counts a file as processed.
                    // This branch reverses both the total and processed counts, once for the
                    // file's rule and once for the overall totals under the empty path.
                    if (getMirrorValue("FILE_STAT2", path) == "1")
                    {
                        addRuleStatValue(path, "TotalFiles", -1);
                        addRuleStatValue("", "TotalFiles", -1);
                        addRuleStatValue(path, "ProcessedFiles", -1);
                        addRuleStatValue("", "ProcessedFiles", -1);
                    }



                    // A file with no stored server ID was never uploaded, so there is nothing to
                    // delete on the server and the method returns before the stop checks.
                    tt = getMirrorValue("FILE_ID", path);

                    getPresentation(path);

                    if (tt == "")
                    {
                        logger.debugLog("INFO", "delete server file pass,no Mirror FILE ID");
                        dropSyncFromServer = false;
                        return;
                    }

                    if (isStopOpNow(isBackup))
                    {
                        logger.debugLog("INFO", "deleteProcess dropped");
                        dropSyncFromServer = false;
                        return;
                    }

                    if (dropDeleteProcess)
                    {
                        logger.debugLog("INFO", "dropDeleteProcess is true, deleteProcess dropped");
                        dropSyncFromServer = false;
                        return;
                    }

                    // Uses the same server call as the folder branch, with the "FILE" kind and the
                    // FILE_ID read above.
                    if (deleteFolderFile("FILE", tt, isBackup, specialFolderUserId))
                    {
                        logger.debugLog("INFO", "delete cloud file ok");
                        DeleteFitemChangeMirrorValue(true, path, "deleteProcess");

                        logger.debugLog("INFO", "modify presentation ok");
                        logger.addHistory("delete:" + path, "OK", isBackup);
                    }
                    else
                    {
                        OBPD.EventInOffLine++;
                        SetAllParentPRESENTATION(path, "0");
                        setMirrorValue("PRESENTATION", path, "1");
                        logger.debugLog("INFO", "delete fail");
                        logger.addHistory("delete:" + path, "Fail", isBackup);
                    }
                }
            }
            dropSyncFromServer = false;
        }

        /// <summary>
        /// Returns true only when inPath exactly matches nowServerMovePath (case-sensitive) and
        /// less than 2 seconds have passed since nowServerMovePathTime. For example, an event 1.5 s
        /// after the server move returns true; one at 2.0 s returns false.
        /// </summary>
        public bool isScanServerMove(string inPath)
        {
            if (inPath == nowServerMovePath)
            {
                if ((new TimeSpan(DateTime.Now.Ticks - nowServerMovePathTime.Ticks)).TotalSeconds < 2)
                {
                    logger.debugLog("INFO", "Server scan rename :" + nowServerMovePath);
                    return true;
                }
            }
            return false;
        }


        public bool isScanServerDelete(string inPath)
        {
            if (nowLocalDeletePath.EndsWith(@"\"))
            {
                //DONOTHING
            }

            // Unlike isScanServerMove there is no time window: any event whose path exactly equals
            // nowLocalDeletePath is reported as a server-scan delete.
            if (inPath == nowLocalDeletePath)
            {
                logger.debugLog("INFO", "Server scan delete :" + nowLocalDeletePath);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Renames the server item identified by oldPath's mirror ID to the last segment of
        /// newPath, then moves the mirror data from oldPath to newPath. The stop check comes before
        /// taking the lock, so a stopped operation never waits on the lock.
        /// </summary>
        public void renameProcess(string newPath, string oldPath, bool isBackup)
        {
            logger.debugLog("INFO", "renameProcess start:" + oldPath + "->" + newPath);
            if (isStopOpNow(isBackup))
            {
                logger.debugLog("INFO", "renameProcess dropped");
                dropSyncFromServer = false;
                return;
            }
            string tt;

            object nowLocker;
            // Takes locker1 for sync and locker3 for backup, the same objects triggerProcess uses
            // for plain sync and backup triggers. A rename therefore cannot interleave with an
            // upload running under those lockers.
            if (!isBackup)
            {
                nowLocker = locker1;
            }
            else
            {
                nowLocker = locker3;
            }

            lock (nowLocker)
            {


                // The user ID is resolved from oldPath because newPath has no mirror entries yet.
                string specialFolderUserId = GetspecialFolderUerId(oldPath);

                if (getMirrorValue("FOLDER_ID", oldPath) != "")
                {
                    logger.debugLog("INFO", "rename a folder");
                    tt = getMirrorValue("FOLDER_ID", oldPath);
                    if (tt == "")
                    {
                        dropSyncFromServer = false;
                        return;
                    }
                    // Only Path.GetFileName(newPath) is sent, together with the item's server ID.
                    // The result string "0" is treated as success and "218" as a parent folder ID
                    // error, per the log messages below.
                    string retstr = renameFolderFile("FOLDER", Path.GetFileName(newPath), tt, isBackup, specialFolderUserId);
                    if (retstr == "0")
                    {
                        logger.debugLog("INFO", "rename ok!");
                        // Mirror data is moved before the presentation change. FOLDER_ID is copied
                        // to newPath and cleared on oldPath, and oldPath's PRESENTATION is emptied
                        // so no stale state remains under the old name.
                        renameMirror(oldPath, newPath);
                        setMirrorValue("FOLDER_ID", newPath, tt);
                        setMirrorValue("FOLDER_ID", oldPath, "");
                        setMirrorValue("PRESENTATION", oldPath, "");

                        changePresentation(newPath, "1", isBackup, true);


                        try
                        {
                            // Builds the key by removing ':' from newPath. If the key exceeds
                            // MaxReplaceKeyLength, its first ReplaceKeyPreFixLength characters are
                            // lowercased with MirrorReplaceKeyDeCulture, UTF-16 encoded and
                            // CRC32-hashed. The decimal CRC, "_" and the unhashed remainder then
                            // form the key. For example, "C:\Data" becomes "C\Data", and a long
                            // key becomes "<crc>_<rest>".
                            string replaceKey = newPath.Replace(":", "");

                            if (replaceKey.Length > (this.MaxReplaceKeyLength))
                            {
                                replaceKey = Convert.ToString(CRC32.CalcCRC32Byte(Encoding.Unicode.GetBytes(((replaceKey.Substring(0, this.ReplaceKeyPreFixLength)).ToLower(this.MirrorReplaceKeyDeCulture))))) + "_" + replaceKey.Substring(this.ReplaceKeyPreFixLength);
                            }

                            string iniPath = "";
                            if (triggerBackupStatus)
                            {
                                // The ini file sits under newPath\<replaceKey>\.awo\ and is named
                                // from userID. Its PATHKEY entry is rewritten to the new path with
                                // a trailing backslash.
                                iniPath = newPath + @"\" + replaceKey + @"\.awo\" + userID + "_-10000_info.eeesync";
                            }
                            else
                            {
                                iniPath = newPath + @"\" + replaceKey + @"\.awo\" + userID + "_-10000_info.eeesync";
                            }
                            IniFile change_iniFile = new IniFile(iniPath);
                            change_iniFile.IniWriteValue("PATHKEY", "PATHKEY", newPath + @"\");


                        }
                        catch (Exception ee)
                        {
                            // A failure while updating the ini file is only logged; the server
                            // rename and mirror moves above stand.
                            logger.debugLog("INFO", "modify presentation Err:" + ee.Message);
                        }

                        // SHCNF_PATHW tells the shell the item argument is a wide-character path
                        // string, and SHCNE_UPDATEITEM asks it to refresh that item. Here the item
                        // passed is the triggerfullPath field.
                        SHChangeNotify(HChangeNotifyEventID.SHCNE_UPDATEITEM, HChangeNotifyFlags.SHCNF_PATHW, triggerfullPath, new IntPtr(0));
                        
                        logger.debugLog("INFO", "modify presentation ok!");
                        logger.addHistory("rename:" + oldPath + " -> " + newPath, "OK", isBackup);
                    }
                    else if (retstr == "218")
                    {
                        // On "218" the parent directory of newPath gets PRESENTATION and FOLDER_ID
                        // set to "0". oldPath's mirror entry is removed, and the method returns
                        // without recording anything under newPath.
                        logger.debugLog("INFO", "rename fail, parent folder id error");

                        setMirrorValue("PRESENTATION", SystemIODirectoryGetName(newPath), "0");
                        setMirrorValue("FOLDER_ID", SystemIODirectoryGetName(newPath), "0");

                        logger.debugLog("INFO", "modify presentation ok!");
                        logger.addHistory("rename:" + oldPath + " -> " + newPath, "Fail", isBackup);
                        deleteMirror(oldPath);
                        dropSyncFromServer = false;
                        return;
                    }
                    else
                    {
                        logger.debugLog("INFO", "rename fail");
                        logger.addHistory("rename:" + oldPath + " -> " + newPath, "Fail", isBackup);
                    }
                }
                else
                {
                    logger.debugLog("INFO", "rename a file");
                    // Files carry FILE_ID and FILE_MODIFIEDTIME instead of a folder mirror, so
                    // this branch moves those two values individually and does not call
                    // renameMirror.
                    tt = getMirrorValue("FILE_ID", oldPath);

                    if (tt == "")
                    {
                        dropSyncFromServer = false;
                        return;
                    }

                    string retstr = renameFolderFile("FILE", Path.GetFileName(newPath), tt, isBackup, specialFolderUserId);
                    if (retstr == "0")
                    {
                        logger.debugLog("INFO", "rename ok!");
                        setMirrorValue("FILE_ID", newPath, tt);
                        setMirrorValue("FILE_ID", oldPath, "");
                        string modifyed_at = getMirrorValue("FILE_MODIFIEDTIME", oldPath);
                        setMirrorValue("FILE_MODIFIEDTIME", newPath, modifyed_at);
                        setMirrorValue("FILE_MODIFIEDTIME", oldPath, "");

                        setMirrorValue("PRESENTATION", oldPath, "");
                        changePresentation(newPath, "1", isBackup, true);

                        SHChangeNotify(HChangeNotifyEventID.SHCNE_UPDATEITEM, HChangeNotifyFlags.SHCNF_PATHW, triggerfullPath, new IntPtr(0));

                        logger.debugLog("INFO", "modify presentation ok!");
                        logger.addHistory("rename:" + oldPath + " -> " + newPath, "OK", isBackup);
                    }
                    else if (retstr == "218")
                    {
                        logger.debugLog("INFO", "rename fail, parent folder id error");

                        setMirrorValue("PRESENTATION", SystemIODirectoryGetName(newPath), "0");
                        setMirrorValue("FOLDER_ID", SystemIODirectoryGetName(newPath), "0");

                        logger.debugLog("INFO", "modify presentation ok!");
                        logger.addHistory("rename:" + oldPath + " -> " + newPath, "Fail", isBackup);
                        deleteMirror(oldPath);
                        dropSyncFromServer = false;
                        return;
                    }
                    else
                    {
                        logger.debugLog("INFO", "rename fail");
                        logger.addHistory("rename:" + oldPath + " -> " + newPath, "Fail", isBackup);

                    }
                }
            }
            dropSyncFromServer = false;

        }

        /// <summary>
        /// Gets the status of Disable Event Scan from registry setting
        /// </summary>
        /// <returns>true:1 / false:not 1 or Exption</returns>
        private bool getDisableSync()
        {
            string strDisableSync = "";
            // With an empty userID the registry is not read and the result is false. Any
            // exception, including the cast failing on a non-string value such as a DWORD, also
            // leaves strDisableSync empty and yields false.
            try
            {
                if (!string.IsNullOrEmpty(userID))
                {
                    RegistryKey regDisableSync = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath(@"Software\OBSAZA\OmniStore\YoStore\" + userID + @"\BackupSetting"));
                    strDisableSync = (String)regDisableSync.GetValue(@"DisableSync");
                    regDisableSync.Close();
                }
            }
            catch { }
            // Only the exact string "1" counts as disabled; "0", other text or a missing value
            // return false.
            if (strDisableSync == "1") return true;
            return false;
        }

        /// <summary>
        /// Sets the Disable Event Scan value in registry
        /// </summary>
        /// <param name="value"> -true:1 또는 false:0</param>
        private void setDisableSync(bool value)
        {
            try
            {
                RegistryKey Disable = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath(@"Software\OBSAZA\OmniStore\YoStore\" + userID + @"\BackupSetting"), RegistryKeyPermissionCheck.ReadWriteSubTree);
                if (value)
                {
                    // Stored as the strings "1" and "0", which matches the string comparison in
                    // getDisableSync. Any exception while opening or writing is swallowed.
                    Disable.SetValue(@"DisableSync", "1");
                }
                else
                {
                    Disable.SetValue(@"DisableSync", "0");
                }
                Disable.Close();
                Disable = null;
            }
            catch { }
        }

        /// <summary>
        /// 傳送泡泡訊息給tabrunner
        /// </summary>
        /// <param name="message"></param>
        private void sendBubbleMessage(string message)
        {
            try
            {
                // Writes the message to the "NewPop" value under two registry keys and then to the
                // Application event log. Each step has its own try block, so one failing does not
                // stop the others.
                RegistryKey Eggsetting = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath(@"Software\OBSAZA\OmniStore\YoStore\"), RegistryKeyPermissionCheck.ReadWriteSubTree);
                Eggsetting.SetValue("NewPop", message);
                Eggsetting.Close();
            }
            catch { }

            try
            {
                RegistryKey Eggsetting = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath(@"Software\ECAREME\OmniStore\YoStore\NewWebStorage"), RegistryKeyPermissionCheck.ReadWriteSubTree);
                Eggsetting.SetValue("NewPop", message);
                Eggsetting.Close();
            }
            catch { }

            try
            {
                // If the source is not yet registered, WriteEntry tries to create it, which needs
                // elevated rights; that failure is silently ignored like the rest.
                System.Diagnostics.EventLog evl = new System.Diagnostics.EventLog();
                evl.Log = "Application";
                evl.Source = "BRIVERIA WebStorage";
                evl.WriteEntry(message, System.Diagnostics.EventLogEntryType.Information);

            }
            catch { }
        }

        /// <summary>
        /// Works on the trigger fields instead of parameters. It picks a lock by folder category,
        /// applies the automation switches, then uploads the folder or file under the lock. Finally
        /// it updates status, times and bubble messages. An empty triggerfullPath forces a full
        /// scan of the backup or sync folders.
        /// </summary>
        public void triggerProcess()
        {
            logger.debugLog("INFO", @"triggerProcess start, triggerFullPath = " + triggerfullPath);
            try
            {

                // TeamFolderID is loaded lazily from the current user's MyTeamFolderID registry
                // value, defaulting to "" when the value is missing.
                if (string.IsNullOrEmpty(TeamFolderID))
                {
                    string nowCurrentUser = getCurrentUser();

                    RegistryKey regUIKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath(@"Software\OBSAZA\OmniStore\YoStore\" + nowCurrentUser + @"\BackupSetting"));
                    TeamFolderID = (string)regUIKey.GetValue("MyTeamFolderID", "");
                }
                long nowsize = 0;
                string nowext = "";

                if (triggerBackupStatus)
                {
                    logger.debugLog("INFO", "backup trigger:" + triggerfullPath);
                    currentLocker = locker3;
                }
                else
                {
                    currentLocker = locker1;
                    // Tests each special-folder entry in order. An entry under the collaboration
                    // root maps to lockerCollaboration, one under the business root to
                    // lockerProjectSpace, and one whose ID equals TeamFolderID to lockerTeam. The
                    // loop stops at the first entry whose local path prefixes the trigger path;
                    // with no match, locker1 stays.
                    for (int j = 0; j < specialFolderListCount; j++)
                    {
                        if (specialFolderLocalPathList[j].ToLower(System.Globalization.CultureInfo.CurrentCulture).StartsWith(mainLocalCollaborationPath().ToLower(System.Globalization.CultureInfo.CurrentCulture)))
                        {
                            if (triggerfullPath.ToLower().StartsWith(specialFolderLocalPathList[j].ToLower()))
                            {
                                logger.debugLog("INFO", "Collaboration trigger:" + triggerfullPath);

                                currentLocker = lockerCollaboration;
                                break;
                            }
                        }
                        else if (specialFolderLocalPathList[j].ToLower(System.Globalization.CultureInfo.CurrentCulture).StartsWith(Business_BusinessFolderPath.ToLower(System.Globalization.CultureInfo.CurrentCulture)))
                        {
                            if (triggerfullPath.ToLower().StartsWith(specialFolderLocalPathList[j].ToLower()))
                            {
                                // Only project-space triggers get a size and extension limit;
                                // otherwise nowsize stays 0 and nowext "". Both are passed to
                                // uploadFolder and UploadFileStatusHandler_Pre.
                                nowsize = specialFolderFileSizeLimitList[j];
                                nowext = specialFolderExtList[j];
                                logger.debugLog("INFO", "ProjectSpace trigger:" + triggerfullPath);

                                currentLocker = lockerProjectSpace;
                                break;
                            }
                        }
                        else if ((specialFolderIDList[j] == TeamFolderID) && !string.IsNullOrEmpty(TeamFolderID))
                        {
                            if (triggerfullPath.ToLower().StartsWith(specialFolderLocalPathList[j].ToLower()))
                            {
                                logger.debugLog("INFO", "Team trigger:" + triggerfullPath);
                                currentLocker = lockerTeam;
                                break;
                            }
                        }
                    }
                    // A backup-now item overrides whatever special-folder locker was chosen above.
                    if (isBackupNowItem)
                    {
                        logger.debugLog("INFO", "backupnow trigger:" + triggerfullPath);
                        currentLocker = lockerBackupNow;
                    }
                }

                if (currentLocker == locker1)
                {
                    logger.debugLog("INFO", "mySyncFolder trigger:" + triggerfullPath);
                }

                // Backup triggers stop when backup automation is disabled. With sync automation
                // disabled, only plain sync, collaboration and team triggers stop; project-space
                // and backup-now triggers still go ahead.
                if (triggerBackupStatus && getAutomation("DisableBackupAutomation") == "1")
                {
                    logger.debugLog("INFO", "backup trigger and backupautomation is false, drop.");
                    return;
                }

                if (!triggerBackupStatus && getAutomation("DisableSyncAutomation") == "1" && currentLocker == locker1)
                {
                    logger.debugLog("INFO", "mysyncfolder trigger and syncautomation is false, drop.");
                    return;
                }

                if (!triggerBackupStatus && getAutomation("DisableSyncAutomation") == "1" && currentLocker == lockerCollaboration)
                {
                    logger.debugLog("INFO", "Collaboration folder trigger and syncautomation is false, drop.");
                    return;
                }

                if (!triggerBackupStatus && getAutomation("DisableSyncAutomation") == "1" && currentLocker == lockerTeam)
                {
                    logger.debugLog("INFO", "Team folder trigger and syncautomation is false, drop.");
                    return;
                }

                bool specialContains = false;
                // True when the trigger path starts with any backup folder path, compared
                // case-insensitively with the invariant culture. The result is passed to the
                // pre-upload and risk handlers.
                for (int j = 0; j < backupFolderListCount; j++)
                {
                    if (triggerfullPath.ToLower(System.Globalization.CultureInfo.InvariantCulture).StartsWith(backupFolderLocalPathList[j].ToLower(System.Globalization.CultureInfo.InvariantCulture)))
                    {
                        specialContains = true;
                        break;
                    }
                }

                strEventType = "";

                // The same GUID is logged before and inside the lock, so the two log lines of one
                // trigger can be paired when several triggers queue on the same locker.
                Guid g = Guid.NewGuid();
                logger.debugLog("INFO", @"triggerProcess SL- " + g);
                lock (currentLocker)
                {
                    logger.debugLog("INFO", @"triggerProcess IL- " + g);

                    // Reset inside the lock so each trigger's bubble message reflects only its own
                    // uploads.
                    triggerMainSyncUploadFileCount = 0;
                    triggerBackupUploadFileCount = 0;

                    triggerParentFolderID = getFolderID(SystemIODirectoryGetName(triggerfullPath));

                    // An empty path means the whole area is rescanned. In that case the event
                    // status, completion times and bubble messages below are all skipped.
                    if (string.IsNullOrEmpty(triggerfullPath))
                    {
                        logger.debugLog("INFO", "triggerParentFolderID == null " + triggerfullPath);
                        logger.debugLog("INFO", "force backup or sync scan");
                        if (triggerBackupStatus)
                        {
                            scanBackupFolders();
                        }
                        else
                        {
                            scanSyncFolders(false);
                        }
                    }
                    else
                    {
                        if (triggerBackupStatus)
                        {
                            // Marks the event as running; it is reset to "0" at completion and in
                            // the catch block.
                            setStatus("BackupEventStatus", "1");
                        }
                        else
                        {
                            setStatus("SyncEventStatus", "1");
                        }
                        // Excluded paths skip the upload but still reach the completion status and
                        // time updates.
                        if (!isInExcludeList(triggerfullPath, triggerBackupStatus))
                        {
                            if (System.IO.Directory.Exists(triggerfullPath))
                            {
                                // After a successful folder upload, the root folder is found by
                                // walking up the parents, and that root is scanned so the server
                                // and mirror state match the whole tree.
                                if (uploadFolder(triggerfullPath, triggerParentFolderID, triggerBackupStatus, false, true, true, nowsize, nowext))
                                {


                                    string rootBackupPath = GetRootBackupFolderPath(triggerfullPath);
                                    logger.debugLog("INFO", "triggerProcess rootBackupPath:" + rootBackupPath + " ID:" + getFolderID(rootBackupPath));
                                    scanAFolder(rootBackupPath, getFolderID(rootBackupPath), true, false, "FF", userID, 0, "", false);
                                }
                            }
                            else
                            {
                                // Starts as a success with Status -999. If the retry loop never
                                // runs (MaxConnRetryCount of 0 or multi_retry false), the failure
                                // block after the loop is skipped.
                                uploadFile_Return retuf;
                                retuf = new uploadFile_Return();
                                retuf.UpoadOK = true;
                                retuf.Status = -999;

                                int pretry = 0;
                                // Each pass counts totals, runs the pre-check, uploads between two
                                // stop checks and breaks on success. On failure the handlers
                                // decide whether to give up. When a handler sets pretry to
                                // MaxConnRetryCount without breaking, the existence check and the
                                // sleep still run once before the loop condition ends it.
                                for (; pretry < MaxConnRetryCount && multi_retry; pretry++)
                                {
                                    long nowFileSize = getFileSize(triggerfullPath);

                                    // The FILE_STAT flag makes the total count and size apply once
                                    // per file, across retries and repeated triggers alike.
                                    if (getMirrorValue("FILE_STAT", triggerfullPath) == "")
                                    {
                                        addRuleStatValue(triggerfullPath, "TotalFiles", 1);
                                        addRuleStatValue(triggerfullPath, "TotalSize", nowFileSize);
                                        addRuleStatValue("", "TotalFiles", 1);
                                        addRuleStatValue("", "TotalSize", nowFileSize);
                                        setMirrorValue("FILE_STAT", triggerfullPath, "1");
                                    }

                                    // When the pre-check rejects the file on the first pass, retuf
                                    // is still the initial success, so no failure is recorded. On
                                    // a later pass it holds the previous failed upload, and the
                                    // failure block runs.
                                    if (!UploadFileStatusHandler_Pre(specialContains, triggerfullPath, nowsize, nowext))
                                    {
                                        pretry = MaxConnRetryCount;
                                        break;
                                    }

                                    // The method returns at once and clears currentLocker itself,
                                    // because the reset at the end of the method is not reached on
                                    // this path.
                                    if (isStopOpNow(triggerBackupStatus))
                                    {
                                        logger.debugLog("INFO", "triggerProcess stop:isStopOpNow");
                                        currentLocker = null;
                                        return;
                                    }
                                    logger.debugLog("INFO", "triggerProcess uploadFile start:" + triggerfullPath);
                                    retuf = uploadFile(triggerfullPath, triggerParentFolderID, triggerBackupStatus, false, true, true);
                                    logger.debugLog("INFO", "triggerProcess uploadFile end:" + retuf.UpoadOK.ToString());

                                    if (isStopOpNow(triggerBackupStatus))
                                    {
                                        logger.debugLog("INFO", "triggerProcess stop:isStopOpNow");
                                        currentLocker = null;
                                        return;
                                    }
                                    if (retuf.UpoadOK)
                                    {
                                        // The presentation is set only if the file still exists,
                                        // but the mirror PRESENTATION value is written in both
                                        // cases.
                                        if (System.IO.File.Exists(triggerfullPath))
                                        {
                                            setPresentation(triggerfullPath, "1", triggerBackupStatus);
                                        }
                                        // The FILE_STAT2 flag makes the processed counts apply
                                        // once per file; deleteProcess reverses them when the file
                                        // is deleted.
                                        if (getMirrorValue("FILE_STAT2", triggerfullPath) == "")
                                        {
                                            addRuleStatValue(triggerfullPath, "ProcessedFiles", 1);
                                            addRuleStatValue(triggerfullPath, "ProcessedSize", nowFileSize);
                                            addRuleStatValue("", "ProcessedFiles", 1);
                                            addRuleStatValue("", "ProcessedSize", nowFileSize);
                                            setMirrorValue("FILE_STAT2", triggerfullPath, "1");
                                        }
                                        setMirrorValue("PRESENTATION", triggerfullPath, "1");
                                        break;
                                    }

                                    // If either handler returns false, retrying stops; otherwise
                                    // the file is marked PRESENTATION "0" and the next pass
                                    // retries it.
                                    if (!UploadFileStatusHandler_After(retuf))
                                    {
                                        pretry = MaxConnRetryCount;
                                    }
                                    else if (!UploadFileStatusHandler_Risk(retuf, specialContains, triggerfullPath))
                                    {
                                        pretry = MaxConnRetryCount;
                                    }
                                    else
                                    {
                                        setMirrorValue("PRESENTATION", triggerfullPath, "0");
                                    }

                                    // A file deleted during the retries ends the loop without a
                                    // further upload attempt.
                                    if (File.Exists(triggerfullPath) == false)
                                    {
                                        break;
                                    }



                                    // The setting is in seconds, so a value of 5 waits 5000 ms
                                    // between attempts.
                                    Thread.Sleep(MaxConnRetrySleepSec_NotFailFunction * 1000);
                                }


                                // On final failure, lastChangeSeq is cleared for sync triggers
                                // only. Every parent gets PRESENTATION "0", the offline event
                                // counter rises and a Fail history entry is added.
                                if (retuf.UpoadOK == false)
                                {
                                    logger.debugLog("INFO", "upload file error! retry=" + Convert.ToString(pretry));

                                    if (!triggerBackupStatus)
                                    {
                                        lastChangeSeq = "";
                                    }

                                    SetAllParentPRESENTATION(triggerfullPath, "0");
                                    OBPD.EventInOffLine++;
                                    logger.addHistory("upload:" + triggerfullPath, "Fail", triggerBackupStatus);

                                }


                            }

                        }

                        #region 設定完成的狀態
                        // Status is reset and the last event and processing times are stamped for
                        // the backup or sync side of this trigger.
                        if (triggerBackupStatus)
                        {
                            setStatus("BackupEventStatus", "0");
                            setLastProcessingTime("LastBackupEventTime");
                            setLastProcessingTime("LastBackupTime");
                        }
                        else
                        {
                            setStatus("SyncEventStatus", "0");
                            setLastProcessingTime("LastSyncEventTime");
                            setLastProcessingTime("LastSyncTime");
                        }
                        #endregion

                        #region 泡泡訊息
                        #region Sync 泡泡訊息
                        // The sync bubble is shown by default and can be hidden by setting
                        // HideMySyncFolderPopUP to "1". MSG3's "%value%" is replaced by the count,
                        // so 3 uploads put "3" in the message.
                        if (triggerMainSyncUploadFileCount > 0 && getBackupSettingValue("HideMySyncFolderPopUP") != "1")
                        {
                            sendBubbleMessage(MSG3.Replace("%value%", Convert.ToString(triggerMainSyncUploadFileCount)));
                        }
                        #endregion

                        #region Backup 泡泡訊息
                        // The backup bubble is opt-in, shown only when ShowBackupPopUP_ItemFinish
                        // is "1". If the language lookup throws, an empty message is still sent.
                        if (triggerBackupUploadFileCount > 0 && getBackupSettingValue("ShowBackupPopUP_ItemFinish") == "1")
                        {
                            string backupPopMsg = "";
                            try
                            {
                                backupPopMsg = languageString["backup_scan_complete"].ToString();
                            }
                            catch { };
                            sendBubbleMessage(backupPopMsg);
                        }
                        #endregion
                        #endregion
                    }//end if scan all folder
                }
            }
            catch (Exception e)
            {
                // An unexpected error clears the locker and resets the same status and times as
                // normal completion, so the event is not left marked as running.
                currentLocker = null;
                logger.debugLog("ERROR", "triggerProcess() unexpected error." + e.Message + "\n" + e.Source);
                if (triggerBackupStatus)
                {
                    setStatus("BackupEventStatus", "0");
                    setLastProcessingTime("LastBackupEventTime");
                    setLastProcessingTime("LastBackupTime");
                }
                else
                {
                    setStatus("SyncEventStatus", "0");
                    setLastProcessingTime("LastSyncEventTime");
                    setLastProcessingTime("LastSyncTime");
                }
            }
            currentLocker = null;
        }

        /// <summary>
        /// Recurses through parent folders until IsRoot accepts one and returns that folder. For
        /// example, if "D:\Backup\Docs" is a root, "D:\Backup\Docs\a" returns "D:\Backup\Docs"
        /// after one step.
        /// </summary>
        private string GetRootBackupFolderPath(string inPath)
        {
            string retstr = "";
            if (IsRoot(inPath))
            {
                retstr = inPath;
            }
            else
            {
                string tt1 = FSIO_GetFItemParentFolderPath(inPath);

                retstr = GetRootBackupFolderPath(tt1);
            }

            return retstr;
        }

        private bool IsFileExtCanSync(string FilePath, string FileExtLimit)
        {
            //批次設定檔案類型的同步機制 (yostore.ini 沒有definition時，還是以全部同步處理)
            if (string.IsNullOrEmpty(FileExtLimit)) { return true; }
            if (string.IsNullOrEmpty(FileExtLimit.Trim())) { return true; }

            //return false代表此檔案不需要upload
            if (string.IsNullOrEmpty(FilePath)) { return false; }

            //針對單一檔案做特別的限制
            bool retstr = true;//預設包含此檔案
            // The limit has entries separated by ':', each written as sign '>' extension. The
            // first entry's sign sets the default: "+" makes it a list of allowed types (default
            // false), and anything else a list of blocked types (default true).
            string[] tts = null;

            try
            {
                if (FileExtLimit.Split(new char[] { '>' })[0] == "+")
                {
                    retstr = false;
                }
                else
                {
                    retstr = true;
                }
            }
            catch
            {
                logger.debugLog("INFO", "IsFileExtCanSync get type error! FileExtLimit:" + FileExtLimit);
                return true;
            }


            string myExt = "";
            try
            {
                // The extension is taken after the last '.'; a path without a dot yields the whole
                // path, since LastIndexOf returns -1.
                myExt = FilePath.Substring(FilePath.LastIndexOf(".") + 1);
            }
            catch
            {
                logger.debugLog("INFO", "IsFileExtCanSync get file ext error! FileExtLimit:" + FileExtLimit);
                return true;//取不到副檔名，以全部同步處理
            }


            try
            {
                // The first entry whose extension (dots removed, compared in lowercase) matches
                // decides. For example, "+>.doc:+>.xls" allows "a.DOC" and rejects "a.txt", while
                // "->.exe" rejects "b.exe" and allows "b.txt". An entry without '>' throws on
                // tts[1] and is skipped.
                foreach (String xx in FileExtLimit.Split(new char[] { ':' }))
                {
                    tts = xx.Split(new char[] { '>' });
                    try
                    {
                        if (myExt.ToLower() == tts[1].Replace(".", "").ToLower())
                        {
                            if (tts[0] == "+")
                            {
                                retstr = true;
                                break;
                            }
                            else
                            {
                                retstr = false;
                                break;
                            }
                        }
                    }
                    catch
                    {
                    }
                }
            }
            catch
            {
            }
            return retstr;

        }

    }
}
