/*
 * Keeps a backup and sync client's local records in step with the folders it watches. These
 * records are registry counters, problem lists and change sequences, plus per-folder "mirror" INI
 * files that map local items to server IDs. getStat zeroes the statistics and rescans every
 * backup, main sync and special folder. scanBackupFolders, holding locker3, looks up missing
 * server folder IDs and scans each backup rule, and scanBackupRuleExist removes rules whose local
 * path is gone. checkIsMoveEvent pairs a recent delete with a new path of the same name and passes
 * it to moveProcess, which moves the item on the server and carries its mirror entries over.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Xml;
using System.Windows.Forms;
using System.Globalization;
using System.IO;
using Microsoft.Win32;


namespace RalvoRio.Yostore
{
    partial class BulkProcess
    {
        /// <summary>
        /// Loads the last change sequences from the user's ChangeSeq registry key: the main sync
        /// folder's under the value name MySyncFolder and each special folder's under its display
        /// name, with "" for a missing value. Any exception is only logged, and fields not yet
        /// reached keep their earlier values.
        /// </summary>
        public void loadChangeSeq()
        {
            try
            {
                RegistryKey reg = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\ChangeSeq"));
                lastChangeSeq = (string)reg.GetValue("MySyncFolder");

                for (int i = 0; i < specialFolderListCount; i++)
                {
                    // Index i must line up with specialFolderDisplayList, so that list needs at
                    // least specialFolderListCount entries.
                    specialFolderLastChangeSeq[i] = (string)reg.GetValue(specialFolderDisplayList[i], "");
                }
                reg.Close();
                reg = null;


            }
            catch (Exception ex)
            {
                logger.debugLog("ERROR", "program error, message = " + ex.Message + ", stack trace = " + ex.StackTrace);
            }

        }

        /// <summary>
        /// Zeroes the five counters of one rule's statistics; getStat passes "" for the overall
        /// totals and a local folder path for each rule.
        /// </summary>
        private void resetRuleStat(string rule)
        {
            updateRuleStatValue(rule, "TotalFiles", 0);
            updateRuleStatValue(rule, "TotalFolders", 0);
            updateRuleStatValue(rule, "TotalSize", 0);

            updateRuleStatValue(rule, "ProcessedFiles", 0);
            updateRuleStatValue(rule, "ProcessedSize", 0);
        }

        /// <summary>
        /// Removes every subkey under the user's Stat key, so counters of rules that are no longer
        /// configured are gone before getStat rebuilds them. There is no try block, so a registry
        /// failure propagates to the caller and aborts getStat.
        /// </summary>
        private void deleteAllRuleStat()
        {

            RegistryKey reg = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\Stat"), RegistryKeyPermissionCheck.ReadWriteSubTree);
            string[] subkeylist = reg.GetSubKeyNames();
            for (int i = 0; i < subkeylist.Length; i++)
            {
                reg.DeleteSubKeyTree(subkeylist[i]);

            }
            reg.Close();
            reg = null;
        }

        /// <summary>
        /// Clears one kind of problem-file list by deleting every value, but not the subkeys, under
        /// the matching ProblemFiles key. backup, sync_scan_local and sync_from_server each map to
        /// their own key, and any other type returns without doing anything. Errors are swallowed,
        /// so a scan still starts when the list can't be cleared.
        /// </summary>
        private void deleteProblemFiles(ProblemFilesType inProblemFilesType)
        {
            try
            {
                RegistryKey reg = null;
                if (inProblemFilesType == ProblemFilesType.backup)
                {
                    reg = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\ProblemFiles\\Backup"), RegistryKeyPermissionCheck.ReadWriteSubTree);
                }
                else if (inProblemFilesType == ProblemFilesType.sync_scan_local)
                {
                    reg = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\ProblemFiles\\Sync"), RegistryKeyPermissionCheck.ReadWriteSubTree);
                }
                else if (inProblemFilesType == ProblemFilesType.sync_from_server)
                {
                    reg = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\ProblemFiles\\SyncS"), RegistryKeyPermissionCheck.ReadWriteSubTree);
                }
                else
                {
                    return;
                }

                string[] subkeylist = reg.GetValueNames();
                for (int i = 0; i < subkeylist.Length; i++)
                {
                    reg.DeleteValue(subkeylist[i]);
                }
                reg.Close();
                reg = null;
            }
            catch { }
        }


        /// <summary>
        /// Rebuilds statistics from scratch: old stat keys go first, then the overall counters
        /// (rule "") are zeroed. Each folder's counters are zeroed just before that folder is
        /// scanned, so counts from an earlier run never add to the new ones. Scanning runs over
        /// backup folders, then the main sync folder, then special folders, and setGetStat("3")
        /// runs only after all scans have returned.
        /// </summary>
        public void getStat()
        {
            logger.debugLog("INFO", "getStatistics start");
            deleteAllRuleStat();

            logger.debugLog("INFO", "delete all rule stat ok!");

            resetRuleStat("");

            for (int i = 0; i < backupFolderListCount; i++)
            {

                resetRuleStat(backupFolderLocalPathList[i]);

                // Backup folders pass true for both flags, the fixed privilege "FF", the current
                // user, a size limit of 0 and no extension filter; scanBackupFolders makes the
                // same call with the second flag false.
                scanAFolder(backupFolderLocalPathList[i], backupFolderIDList[i], true, true, "FF", userID, 0, "", false);
            }
            logger.debugLog("INFO", "getBackupStatistics ok");

            // The main sync folder is skipped when it holds the marker "DO_NOT_APPLY".
            if (mainSyncFolder != "DO_NOT_APPLY")
            {
                resetRuleStat(mainSyncFolderPath);

                scanAFolder(mainSyncFolderPath, mainSyncFolderID, false, true, "FF", userID, 0, "", false);
            }

            for (int i = 0; i < specialFolderListCount; i++)
            {
                resetRuleStat(specialFolderLocalPathList[i]);

                // Special folders pass their own privilege, owner user ID, size limit and
                // extension list, all read from lists that share index i.
                scanAFolder(specialFolderLocalPathList[i], specialFolderIDList[i], false, true, specialFolderPrivilegeList[i], specialFolderUserIDList[i], specialFolderFileSizeLimitList[i], specialFolderExtList[i], true);
            }
            setGetStat("3");
            logger.debugLog("INFO", "getSyncStatistics ok");
        }

        /// <summary>
        /// For each backup rule whose local path no longer exists as a file or a folder, removes
        /// the rule's value from the BackupRule registry key, first deleting the server copy when a
        /// server ID can be found. The application exits afterwards if isok is true, so the changed
        /// rules are loaded on the next start. isok holds the result of the latest removal attempt,
        /// because each server deletion sets it to false before trying.
        /// </summary>
        public void scanBackupRuleExist()
        {
            if (backupFolderListCount > 0)
            {
                bool isok = false;
                for (int i = 0; i < backupFolderListCount; i++)
                {

                    try
                    {
                        string entryid = "";
                        bool isapath = false;
                        bool isafile = false;//used to check whether ID is a file or a folder.
                        entryid = backupFolderIDList[i];
                        // The ID is looked up in this order: the rule's stored ID, then a FILE_ID
                        // in the mirror (marking a file), then getFolderID on the path (marking a
                        // folder). A stored ID leaves both flags false, so its kind is found by
                        // asking the server further down.
                        if (string.IsNullOrEmpty(entryid))
                        {
                            entryid = getMirrorValue("FILE_ID", backupFolderLocalPathList[i]);
                            if (string.IsNullOrEmpty(entryid))
                            {
                                entryid = getFolderID(backupFolderLocalPathList[i]);
                                if (!string.IsNullOrEmpty(entryid))
                                {
                                    isapath = true;
                                }
                            }
                            else
                            {
                                isafile = true;
                            }
                        }
                        if (string.IsNullOrEmpty(entryid))
                        {
                            // With no server ID there is nothing to delete remotely, so a vanished
                            // path just loses its rule value.
                            if (System.IO.File.Exists(backupFolderLocalPathList[i]) == false && System.IO.Directory.Exists(backupFolderLocalPathList[i]) == false)
                            {
                                logger.debugLog("BACKUPINFO", "Scan a backup item(no id) " + backupFolderLocalPathList[i] + " not Exists");
                                Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\BackupRule"), RegistryKeyPermissionCheck.ReadWriteSubTree).DeleteValue(backupFolderLocalPathList[i]);

                                isok = true;
                            }
                        }
                        else
                        {
                            if (System.IO.File.Exists(backupFolderLocalPathList[i]) == false && System.IO.Directory.Exists(backupFolderLocalPathList[i]) == false)
                            {
                                logger.debugLog("BACKUPINFO", "Scan a backup item " + backupFolderLocalPathList[i] + " not Exists");

                                //delete folder/file
                                isok = false;
                                if (isapath)
                                {
                                    isok = deleteFolderFile("FOLDER", entryid, true, userID);
                                }
                                else if (isafile)
                                {
                                    isok = deleteFolderFile("FILE", entryid, true, userID);
                                }
                                else
                                {
                                    // When the kind is unknown, the server is asked about the ID
                                    // as a folder (isfolder 1) and then, if nothing was deleted,
                                    // as a file (isfolder 0). Deletion goes ahead only when the
                                    // reply has status 0 and its Base64-decoded display name
                                    // matches the list entry at index i. Both names are
                                    // lower-cased under the current culture before comparing, so
                                    // "Reports" matches "reports".
                                    string sUp = "";
                                    string responseString = "";
                                    if (!string.IsNullOrEmpty(entryid))
                                    {
                                        //try folder
                                        sUp = "<getentryinfo><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><entryid>" + entryid + "</entryid><isfolder>1</isfolder><userid>" + userID + "</userid></getentryinfo>";
                                        responseString = postData(SURL1.infoRelayURL + "/fsentry/getentryinfo/", sUp, true);
                                        try
                                        {
                                            if(responseString.IndexOf("<status>0</status>")!=-1)
                                            {
                                                //compare name ok
                                                XmlDocument myNewsKBs = new XmlDocument();
                                                // With no resolver set, loading the reply fetches no
                                                // external resources it names.
                                                myNewsKBs.XmlResolver = null;
                                                myNewsKBs.LoadXml(responseString);
                                                // A reply without the expected getentryinfo or
                                                // display node throws here; the exception is
                                                // swallowed and isok stays false.
                                                if (Obsaza.Utility.SimpleBase64.Decode(myNewsKBs.SelectNodes("getentryinfo").Item(0).SelectNodes("display").Item(0).InnerText).ToLower(CultureInfo.CurrentCulture) == backupExcludeFolderDisplayList[i].ToLower(CultureInfo.CurrentCulture))
                                                {
                                                    isok = deleteFolderFile("FOLDER", entryid, true, userID);
                                                }
                                            }
                                        }
                                        catch { }
                                    }

                                    if (!isok && !string.IsNullOrEmpty(entryid))
                                    {
                                        //try file
                                        sUp = "<getentryinfo><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><entryid>" + entryid + "</entryid><isfolder>0</isfolder><userid>" + userID + "</userid></getentryinfo>";
                                        responseString = postData(SURL1.infoRelayURL + "/fsentry/getentryinfo/", sUp, true);
                                        try
                                        {
                                            if (responseString.IndexOf("<status>0</status>") != -1)
                                            {
                                                //compare name ok
                                                XmlDocument myNewsKBs = new XmlDocument();
                                                myNewsKBs.XmlResolver = null;
                                                myNewsKBs.LoadXml(responseString);
                                                if (Obsaza.Utility.SimpleBase64.Decode(myNewsKBs.SelectNodes("getentryinfo").Item(0).SelectNodes("display").Item(0).InnerText).ToLower(CultureInfo.CurrentCulture) == backupExcludeFolderDisplayList[i].ToLower(CultureInfo.CurrentCulture))
                                                {
                                                    isok = deleteFolderFile("FILE", entryid, true, userID);
                                                } 
                                            }
                                        }
                                        catch { }
                                    }

                                }

                                // The rule value is removed only after the server deletion
                                // reported success, so a failed deletion keeps the rule for the
                                // next run.
                                if (isok)
                                {
                                    Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\BackupRule"), RegistryKeyPermissionCheck.ReadWriteSubTree).DeleteValue(backupFolderLocalPathList[i]);
                                    logger.debugLog("BACKUPINFO", "Scan a backup item " + backupFolderLocalPathList[i] + " not Exists,del OK");
                                }
                            }
                        }

                    }
                    catch (Exception ex)
                    {
                        // The log call is wrapped again because building its message reads the
                        // list at index i, which can itself throw; the fallback message leaves the
                        // path out.
                        try
                        {
                            logger.debugLog("BACKUPINFO", "scanBackupRuleExist " + backupFolderLocalPathList[i] + " error:" + ex.Message);
                        }
                        catch (Exception exx)
                        {
                            logger.debugLog("BACKUPINFO", "scanBackupRuleExist error:" + exx.Message);
                        }
                    }
                }

                //需要重启服务重新更新规则配置
                if (isok == true)
                {
                    logger.debugLog("BACKUPINFO", "Scan a backup item not Exists, stop service to reload rule!");
                    logger.debugLog("ERROR", "scanBackupRuleExist End App");
                    // This closes the whole WinForms application, not just this scan.
                    Application.Exit();
                }
            }

        }
       

        /// <summary>
        /// Runs one backup pass over every rule while holding locker3, so two passes can't overlap.
        /// BackupScanStatus reads "1" while the pass runs and "0" after it. The first-run flag is
        /// "1" during the first pass and "2" once a pass completes. A rule that throws is logged
        /// and the loop goes on with the next one.
        /// </summary>
        public void scanBackupFolders()
        {
            lock (BulkProcess.locker3)
            {
                setStatus("BackupScanStatus", "1");

                deleteProblemFiles(ProblemFilesType.backup);

                // "2" marks an earlier completed pass and is never set back to "1" here.
                if (getBackupFirstRun() != "2")
                {
                    setBackupFirstRun("1");
                }

                if (backupFolderListCount > 0)
                {
                    for (int i = 0; i < backupFolderListCount; i++)
                    {

                        try
                        {
                            logger.debugLog("BACKUPINFO", "Scan a backup folder start:" + backupFolderLocalPathList[i]);
                            // A rule without a stored ID gets one by walking its path one
                            // component at a time from PCFolderID, each getCurrentFolderID call
                            // resolving one name under the previous ID. The drive colon is
                            // dropped, so "C:" is looked up as "C". For a file the last component
                            // is skipped, which yields its parent folder: "C:\Docs\a.txt" walks C,
                            // then Docs.
                            if (backupFolderIDList[i] == "")
                            {
                                string currentFolderID = "";
                                string[] pathArray = backupFolderLocalPathList[i].Split('\\');
                                currentFolderID = PCFolderID;
                                if (System.IO.File.Exists(backupFolderLocalPathList[i]))
                                {
                                    for (int j = 0; j < pathArray.Length - 1; j++)
                                    {
                                        currentFolderID = getCurrentFolderID(pathArray[j].Replace(":", ""), currentFolderID, true, userID);
                                    }
                                }
                                else if (System.IO.Directory.Exists(backupFolderLocalPathList[i]))
                                {
                                    for (int j = 0; j < pathArray.Length; j++)
                                    {
                                        currentFolderID = getCurrentFolderID(pathArray[j].Replace(":", ""), currentFolderID, true, userID);
                                    }
                                }
                                // A failure marker is not stored, so the list stays empty and the
                                // lookup runs again on the next scan.
                                backupFolderIDList[i] = (currentFolderID == "system.notfund" || currentFolderID == "NETWORK_ERROR") ? "" : currentFolderID;

                                //only if exist
                                if (currentFolderID != "" && currentFolderID != "system.notfund" && currentFolderID != "NETWORK_ERROR")
	                            { 
		                            // The scan runs only with a real folder ID; an empty result or
		                            // either failure marker skips this rule for the pass.
		                            scanAFolder(backupFolderLocalPathList[i], currentFolderID, true, false, "FF", userID, 0, "", false);
	                            }
                            }
                            else
                            {
                                scanAFolder(backupFolderLocalPathList[i], backupFolderIDList[i], true, false, "FF", userID, 0, "", false);
                            }
                            // The completion bubble depends on a backup setting. If the language
                            // string is missing, the template is "" and so is the bubble text.
                            if (getBackupSettingValue("ShowBackupPopUP_ItemFinish") == "1")
                            {
                                string regValue = "";
                                try
                                {
                                    regValue = languageString["backupedup_item_completed"].ToString();
                                }
                                catch { }
                                sendBubbleMessage(regValue.Replace("%value%", backupFolderLocalPathList[i]));
                            }
                            logger.debugLog("BACKUPINFO", "Scan a backup folder complete:" + backupFolderLocalPathList[i]);

                        }
                        catch (Exception ex)
                        {
                            try
                            {
                                logger.debugLog("BACKUPINFO", "Scan a backup folder " + backupFolderLocalPathList[i] + " error:" + ex.Message);
                            }
                            catch (Exception exx)
                            {
                                logger.debugLog("BACKUPINFO", "Scan a backup folder error:" + exx.Message);
                            }
                        }
                    }

                }
                // Reached even when some rules failed, since each rule's errors are caught inside
                // the loop.
                setBackupFirstRun("2");

                setStatus("BackupScanStatus", "0");
                // Both the scan time and the backup time are stamped at the end of every pass.
                setLastProcessingTime("LastBackupScanTime");
                setLastProcessingTime("LastBackupTime");

            }

        }

        //****mirror functions***
        //
        private string getMirrorValue(string section, string key)
        {

            // Reads one value for the item at key from the mirror INI of the item's parent folder.
            // It returns "" when PCFolderID is "" or "NOT_EXIST", when the INI is missing or
            // belongs to another path, or when anything throws. A read can also change things: it
            // may delete a .awo folder in the real parent folder and may rewrite or blank the
            // INI's PATHKEY.
            try
            {
                //.awo check

                var filewatcherPath = FSIO_GetFItemParentFolderPath(key) + "\\.awo";
                // A .awo folder that carries the System attribute inside the item's real parent
                // folder is deleted with its contents. A failure to delete it is ignored and the
                // lookup goes on.
                if (Directory.Exists(filewatcherPath) && (new DirectoryInfo(filewatcherPath).Attributes & FileAttributes.System) == FileAttributes.System)
                {
                    try
                    {
                        Directory.Delete(filewatcherPath, true);
                    }
                    catch
                    {
                        // ignored
                    }
                }


                // The mirror folder name is the parent path with every colon removed, so
                // "C:\Docs\a.txt" is filed under mirrorFolderPath\C\Docs. Past MaxReplaceKeyLength
                // characters, the first ReplaceKeyPreFixLength characters are lower-cased with
                // MirrorReplaceKeyDeCulture and replaced by the CRC32 of their UTF-16 bytes plus
                // "_". Every mirror helper repeats this rule, and all copies must stay identical
                // to reach the same folder.
                string keySection = FSIO_GetFItemParentFolderPath(key).Replace(":", "");
                if (keySection.Length > MaxReplaceKeyLength)
                {
                    keySection = System.Convert.ToString(Obsaza.Utility.CRC32.CalcCRC32Byte(System.Text.Encoding.Unicode.GetBytes(keySection.Substring(0, ReplaceKeyPreFixLength).ToLower(MirrorReplaceKeyDeCulture)))) + "_" + keySection.Substring(ReplaceKeyPreFixLength);
                }


                if (PCFolderID == "" || PCFolderID == "NOT_EXIST")
                {
                    return "";
                }


                try
                {
                    string IniPath = "";
                    // The INI sits in the .awo subfolder of the mirror folder and is named from
                    // userID plus the fixed "_-10000_info.eeesync" suffix.
                    if (triggerBackupStatus)
                    {
                        IniPath = mirrorFolderPath + "\\" + keySection + "\\.awo\\" + userID + "_-10000_info.eeesync";
                    }
                    else
                    {
                        IniPath = mirrorFolderPath + "\\" + keySection + "\\.awo\\" + userID + "_-10000_info.eeesync";
                    }


                    if (System.IO.File.Exists(IniPath) == false)
                    {
                        return "";
                    }

                    Obsaza.Utility.IniFile Ini = new Obsaza.Utility.IniFile(IniPath);
                    // PATHKEY holds the real parent path in escaped form; these three replacements
                    // undo the escaping of "=", "[" and "]" that setMirrorValue applies.
                    string pathkayvalue = Ini.IniReadValue("PATHKEY", "PATHKEY");
                    pathkayvalue = pathkayvalue.Replace("*?", "=");
                    pathkayvalue = pathkayvalue.Replace("*<", "[");
                    pathkayvalue = pathkayvalue.Replace("*>", "]");

                    // A PATHKEY without a trailing backslash is rewritten with one. Every value in
                    // FILE_MODIFIEDTIME, PRESENTATION, FILE_ID and FOLDER_ID is then blanked.
                    if (pathkayvalue.EndsWith("\\") == false)
                    {
                        logger.debugLog("INFO", "clear All Pathkay=" + pathkayvalue);
                        Ini.IniWriteValue("PATHKEY", "PATHKEY", pathkayvalue + "\\");

                        List<string> allvalues = Ini.IniGetKeys("FILE_MODIFIEDTIME");
                        for (int i = 0; i < allvalues.Count; i++)
                        {
                            Ini.IniWriteValue("FILE_MODIFIEDTIME", allvalues[i], "");
                        }
                        allvalues = Ini.IniGetKeys("PRESENTATION");
                        for (int i = 0; i < allvalues.Count; i++)
                        {
                            Ini.IniWriteValue("PRESENTATION", allvalues[i], "");
                        }
                        allvalues = Ini.IniGetKeys("FILE_ID");
                        for (int i = 0; i < allvalues.Count; i++)
                        {
                            Ini.IniWriteValue("FILE_ID", allvalues[i], "");
                        }
                        allvalues = Ini.IniGetKeys("FOLDER_ID");
                        for (int i = 0; i < allvalues.Count; i++)
                        {
                            Ini.IniWriteValue("FOLDER_ID", allvalues[i], "");
                        }


                    }

                    string itemName = "";

                    itemName = FSIO_GetFItemName(key);
                    // Names are escaped the same way they were stored: "a=b[1].txt" becomes
                    // "a*?b*<1*>.txt".
                    itemName = itemName.Replace("=", "*?");
                    itemName = itemName.Replace("[", "*<");
                    itemName = itemName.Replace("]", "*>");

                    string tempKey = key;
                    tempKey = FSIO_GetFItemParentFolderPath(key) + "\\" + itemName;
                    // Both the item path and PATHKEY are lower-cased, so the prefix check below
                    // ignores case.
                    tempKey = tempKey.ToLower();

                    pathkayvalue = pathkayvalue.ToLower();

                    string value = "";

                    value = Ini.IniReadValue(section, itemName);

                    // If the item's path doesn't start with PATHKEY, the INI is taken to describe
                    // another folder. PATHKEY is blanked and "" is returned instead of the value
                    // already read; the next setMirrorValue on this INI then writes a fresh
                    // PATHKEY.
                    if (tempKey.StartsWith(pathkayvalue) == false)
                    {
                        logger.debugLog("INFO", "Clear Pathkey: pathkey=" + pathkayvalue + ", tempKey2=" + tempKey);
                        Ini.IniWriteValue("PATHKEY", "PATHKEY", "");

                        Ini = null;

                        return "";
                    
                    }
                    Ini = null;

                    return value;


                }
                catch (Exception ex1)
                {
                    logger.debugLog("ERROR", "program error, message = " + ex1.Message + ", stack trace = " + ex1.StackTrace);
                    return "";
                }

            }
            catch (System.IO.PathTooLongException exlongpath)
            {
                
                // A path longer than the file system allows is logged with its key and treated as
                // having no value.
                logger.debugLog("ERROR", exlongpath.Message);
                logger.debugLog("ERROR", "getMirrorValue Error! PathTooLongException !"+key);
                return "";
            }
            catch
            {
                return "";
            }
        }

        /// <summary>
        /// Moves the mirror folder of oldPath to the name derived from newPath, then copies the
        /// presentation value across. When newPath is an existing folder, it also rewrites the
        /// PATHKEY of its mirror INI and of every mirrored subfolder. Any exception, including one
        /// from the move itself, is swallowed.
        /// </summary>
        private void renameMirror(string oldPath, string newPath)
        {
            try
            {
                // Unlike getMirrorValue, the folder's own path is used here, since its mirror
                // folder holds the INI for the items inside it.
                string keySection = oldPath.Replace(":", "");
                string newKeySection = newPath.Replace(":", "");
                if (keySection.Length > MaxReplaceKeyLength)
                {
                    keySection = System.Convert.ToString(Obsaza.Utility.CRC32.CalcCRC32Byte(System.Text.Encoding.Unicode.GetBytes(keySection.Substring(0, ReplaceKeyPreFixLength).ToLower(MirrorReplaceKeyDeCulture)))) + "_" + keySection.Substring(ReplaceKeyPreFixLength);
                }
                if (newKeySection.Length > MaxReplaceKeyLength)
                {
                    newKeySection = System.Convert.ToString(Obsaza.Utility.CRC32.CalcCRC32Byte(System.Text.Encoding.Unicode.GetBytes(newKeySection.Substring(0, ReplaceKeyPreFixLength).ToLower(MirrorReplaceKeyDeCulture)))) + "_" + newKeySection.Substring(ReplaceKeyPreFixLength);
                }
                // Directory.Move throws when the target mirror folder already exists, and then
                // nothing after it runs.
                System.IO.Directory.Move(mirrorFolderPath + "\\" + keySection, mirrorFolderPath + "\\" + newKeySection);
                //new location ok, move presentation
                if (newPath.IndexOf("_-10000") >= 0)
                {
                    // The last flag of setPresentation is false only when newPath contains
                    // "_-10000".
                    setPresentation(newPath, getPresentation(oldPath), false);
                }
                else
                {
                    setPresentation(newPath, getPresentation(oldPath), true);
                }

                if (System.IO.Directory.Exists(newPath))
                {
                    // Moved INIs still hold the old PATHKEY, which getMirrorValue would reject for
                    // every item; rewriting them for the new location keeps lookups working.
                    resetMirrorPath(newPath);
                }
            }
            catch
            { }
        }

        /// <summary>
        /// Deletes the mirror folder named after oldPath with everything under it, which takes the
        /// mirrors of its subfolders too, since their names nest the same way unless the checksum
        /// rule shortened them. It returns "1" on success or when there was nothing to delete, and
        /// "" after logging a failure.
        /// </summary>
        private string deleteMirror(string oldPath)
        {
            try
            {
                string keySection = oldPath.Replace(":", "");
                if (keySection.Length > MaxReplaceKeyLength)
                {
                    keySection = System.Convert.ToString(Obsaza.Utility.CRC32.CalcCRC32Byte(System.Text.Encoding.Unicode.GetBytes(keySection.Substring(0, ReplaceKeyPreFixLength).ToLower(MirrorReplaceKeyDeCulture)))) + "_" + keySection.Substring(ReplaceKeyPreFixLength);
                }

                if (System.IO.Directory.Exists(mirrorFolderPath + "\\" + keySection))
                    {

                        System.IO.Directory.Delete(mirrorFolderPath + "\\" + keySection, true);
                    }
                return "1";
            }
            catch (Exception ex)
            {
                logger.debugLog("ERROR", "delete mirror files error:" + ex.Message + " " + ex.StackTrace);
                return "";
            }
        }

        /// <summary>
        /// Sets PATHKEY in the mirror INI of path to the path plus a trailing backslash, then
        /// recurses into each real subfolder. A drive root such as "C:\" already ends in one and is
        /// stored unchanged. Subfolders come from the file system, not the mirror, and an exception
        /// stops the walk below the folder where it occurred.
        /// </summary>
        private void resetMirrorPath(string path)
        {
            try
            {
                string keySection = path.Replace(":", "");
                if (keySection.Length > MaxReplaceKeyLength)
                {
                    keySection = System.Convert.ToString(Obsaza.Utility.CRC32.CalcCRC32Byte(System.Text.Encoding.Unicode.GetBytes(keySection.Substring(0, ReplaceKeyPreFixLength).ToLower(MirrorReplaceKeyDeCulture)))) + "_" + keySection.Substring(ReplaceKeyPreFixLength);
                }

                string IniPath = "";
                if (triggerBackupStatus)
                {
                    IniPath = mirrorFolderPath + "\\" + keySection + "\\.awo\\" + userID + "_-10000_info.eeesync";
                }
                else
                {
                    IniPath = mirrorFolderPath + "\\" + keySection + "\\.awo\\" + userID + "_-10000_info.eeesync";
                }


                if (System.IO.File.Exists(IniPath))
                {
                    Obsaza.Utility.IniFile Ini = new Obsaza.Utility.IniFile(IniPath);

                    if (path.EndsWith(":\\"))
                    {
                        Ini.IniWriteValue("PATHKEY", "PATHKEY", path);
                    }
                    else
                    {
                        Ini.IniWriteValue("PATHKEY", "PATHKEY", path + "\\");
                    }
                    Ini = null;
                }

                string[] subFolders = SystemIODirectoryGetDirectories(path, "*");
                for (int i = 0; i < subFolders.Length; i++)
                {
                    resetMirrorPath(subFolders[i]);
                }
            }
            catch
            { }

        }

        /// <summary>
        /// Folds doubled backslashes, drops one trailing backslash, then deletes the key's mirror
        /// folder recursively. It returns false for a blank key or any failure, including a mirror
        /// folder that doesn't exist, since Directory.Delete throws then.
        /// </summary>
        private bool removeMirrorFolder(string key)
        {
            //trim end "\"
            key = key.Replace("\\\\", "\\");
            if (key.EndsWith("\\"))
            {
                key = key.Substring(0, key.Length - 1);
            }

            if (string.IsNullOrEmpty(key.Trim()))
            {
                logger.debugLog("INFO", "setMirrorValue error: key null");
                return false;
            }
            try
            {
                string keySection = key.Replace(":", "");
                if (keySection.Length > MaxReplaceKeyLength)
                {
                    keySection = System.Convert.ToString(Obsaza.Utility.CRC32.CalcCRC32Byte(System.Text.Encoding.Unicode.GetBytes(keySection.Substring(0, ReplaceKeyPreFixLength).ToLower(MirrorReplaceKeyDeCulture)))) + "_" + keySection.Substring(ReplaceKeyPreFixLength);
                }
                System.IO.Directory.Delete(mirrorFolderPath + "\\" + keySection, true);
                logger.debugLog("INFO", "removeMirrorFolder OK!");
                return true;
            }
            catch(Exception ex)
            {
                logger.debugLog("INFO", "removeMirrorFolder ERR:"+ex.Message);
                return false;
            }
        }

        /// <summary>
        /// Stores value for the item at key in its parent folder's mirror INI, creating the mirror
        /// folder, its .awo subfolder and the INI file when missing. Returns "" on success or when
        /// nothing needs writing, otherwise a short error text. The current value is read first
        /// through getMirrorValue, so clearing a value that is already absent writes nothing. That
        /// read may also rewrite or blank PATHKEY.
        /// </summary>
        private string setMirrorValue(string section, string key, string value)
        {
            string ret = "";
            try
            {
                if (getMirrorValue(section, key) == value)
                {
                    return ret;
                }
                //trim end "\"
                key = key.Replace("\\\\", "\\");
                if (key.EndsWith("\\"))
                {
                    key = key.Substring(0, key.Length - 1);
                }

                if (string.IsNullOrEmpty(key.Trim()))
                {
                    logger.debugLog("INFO", "setMirrorValue error: key null");
                    return ret;
                }
                string keySection = FSIO_GetFItemParentFolderPath(key).Replace(":", "");
                if (keySection.Length > MaxReplaceKeyLength)
                {
                    keySection = System.Convert.ToString(Obsaza.Utility.CRC32.CalcCRC32Byte(System.Text.Encoding.Unicode.GetBytes(keySection.Substring(0, ReplaceKeyPreFixLength).ToLower(MirrorReplaceKeyDeCulture)))) + "_" + keySection.Substring(ReplaceKeyPreFixLength);
                }


                if (PCFolderID == "" || PCFolderID == "NOT_EXIST")
                {
                    return "PCFolderID null";
                }

                string IniPath = "";
                if (triggerBackupStatus)
                {
                    IniPath = mirrorFolderPath + "\\" + keySection + "\\.awo\\" + userID + "_-10000_info.eeesync";
                }
                else
                {
                    IniPath = mirrorFolderPath + "\\" + keySection + "\\.awo\\" + userID + "_-10000_info.eeesync";
                }


                // A new INI gets the bytes FF FE, the UTF-16 little-endian byte order mark, and
                // the folders and file are marked Hidden and System. A failure to create or mark
                // the file returns an error text before any value is written.
                if (System.IO.File.Exists(IniPath) == false)
                {
                    if (System.IO.Directory.Exists(mirrorFolderPath + "\\" + keySection) == false)
                    {
                        System.IO.Directory.CreateDirectory(mirrorFolderPath + "\\" + keySection);
                        System.IO.DirectoryInfo di = new System.IO.DirectoryInfo(mirrorFolderPath + "\\" + keySection);
                        di.Attributes = System.IO.FileAttributes.Hidden | System.IO.FileAttributes.System;
                    }

                    if (System.IO.Directory.Exists(mirrorFolderPath + "\\" + keySection + "\\.awo") == false)
                    {
                        System.IO.Directory.CreateDirectory(mirrorFolderPath + "\\" + keySection + "\\.awo");
                        System.IO.DirectoryInfo di = new System.IO.DirectoryInfo(mirrorFolderPath + "\\" + keySection + "\\.awo");
                        di.Attributes = System.IO.FileAttributes.Hidden | System.IO.FileAttributes.System;
                    }

                    try
                    {
                        System.IO.FileStream fs = System.IO.File.Create(IniPath);
                        fs.WriteByte(0xff);
                        fs.WriteByte(0xfe);
                        fs.Close();

                    }
                    catch (Exception ex)
                    {
                        logger.debugLog("ERROR", "Create mirror file >>" + IniPath + " error:" + ex.Message);
                        return "Create mirror file error";
                    }
                    try
                    {
                        System.IO.File.SetAttributes(IniPath, System.IO.FileAttributes.Hidden | System.IO.FileAttributes.System);
                    }
                    catch
                    {
                        logger.debugLog("ERROR", "SetAttributes Error");
                        return "mirror file SetAttributes Error";
                    }
                }
                Obsaza.Utility.IniFile Ini = new Obsaza.Utility.IniFile(IniPath);

                // An empty PATHKEY, in a new INI or after getMirrorValue blanked it, is set to the
                // item's parent path, escaped like names and ending in one backslash. For example,
                // "C:\Docs\a.txt" gives "C:\Docs\", and a drive-root parent "C:\" is stored as it
                // is.
                if (Ini.IniReadValue("PATHKEY", "PATHKEY") == "")
                {
                    Ini = null;
                    Ini = new Obsaza.Utility.IniFile(IniPath);
                    string itemPath = FSIO_GetFItemParentFolderPath(key);

                    itemPath = itemPath.Replace("=", "*?");
                    itemPath = itemPath.Replace("[", "*<");
                    itemPath = itemPath.Replace("]", "*>");

                    if (itemPath.EndsWith(":\\"))
                    {
                        Ini.IniWriteValue("PATHKEY", "PATHKEY", itemPath);
                    }
                    else
                    {
                        Ini.IniWriteValue("PATHKEY", "PATHKEY", itemPath + "\\");
                    }
                }
                //replace = to *?
                string itemName = "";

                itemName = FSIO_GetFItemName(key);

                itemName = itemName.Replace("=", "*?");
                itemName = itemName.Replace("[", "*<");
                itemName = itemName.Replace("]", "*>");
                itemName = itemName.Replace("\\", "");

                
                // An empty value is passed on as null rather than "".
                if (string.IsNullOrEmpty(value))
                {
                    Ini.IniWriteValue(section, itemName, null);
                }
                else
                {
                    Ini.IniWriteValue(section, itemName, value);
                }

                Ini = null;

            }
            catch(System.IO.PathTooLongException tooLongEx)
            {
                logger.debugLog("ERROR", "setMirrorValue PathTooLongException Error:" + tooLongEx.Message);
                return "mirror file PathTooLongException";
            }
            catch(Exception ex)
            {
                logger.debugLog("ERROR", "setMirrorValue Error:" + ex.Message);
                return "Other error";
            }

            return ret;
        }

        /// <summary>
        /// Drops one trailing backslash, then returns "" if no backslash is left. For an existing
        /// file or folder it returns the .NET parent, otherwise the text before the last backslash.
        /// Existing "C:\Docs\a.txt" gives "C:\Docs", existing "C:\Docs" gives "C:\" with its
        /// backslash, and "C:\" gives "". An exception returns the value reached so far.
        /// </summary>
        private string FSIO_GetFItemParentFolderPath(string inPath)
        {
            string out_parentFolderPath = "";

            try
            {


                out_parentFolderPath = inPath;

                if (out_parentFolderPath.EndsWith("\\"))
                {
                    out_parentFolderPath = out_parentFolderPath.Substring(0, out_parentFolderPath.Length - 1);
                }
                if (out_parentFolderPath.IndexOf("\\") < 0)
                {
                    out_parentFolderPath = "";
                }
                else if (System.IO.File.Exists(out_parentFolderPath) || System.IO.Directory.Exists(out_parentFolderPath))
                {
                    out_parentFolderPath = System.IO.Directory.GetParent(out_parentFolderPath).FullName;
                }
                else
                {
                    // Under Mono a listed path reads "folder\/name" and GetParent gives
                    // "folder/name"; the text cut gives the same form.
                    out_parentFolderPath = out_parentFolderPath.Substring(0, out_parentFolderPath.LastIndexOf("\\")).Replace("\\/", "/");
                }
            }
            catch
            {
            }
            return out_parentFolderPath;
        }

        /// <summary>
        /// Returns the last path component after dropping one trailing backslash: Path.GetFileName
        /// for an existing file, the text after the parent path for an existing folder, otherwise
        /// the text after the last backslash or slash. For example, "C:\x\y\" becomes "C:\x\y"; as
        /// an existing folder with parent "C:\x" (4 characters), it yields the text from index 5,
        /// which is "y".
        /// </summary>
        private string FSIO_GetFItemName(string inPath)
        {
            string name = "";
            try
            {

            
            name = inPath;
            if (name.EndsWith("\\")) name = name.Substring(0, name.Length - 1);
            if (System.IO.File.Exists(name))
            {
                name = System.IO.Path.GetFileName(name);
            }
            else if (System.IO.Directory.Exists(name))
            {
                //IMPORTANT remove root path
                name = name.Substring(System.IO.Directory.GetParent(name).FullName.Length + 1);
            }
            else
            {
                name = name.Substring(name.LastIndexOfAny(new char[] { '\\', '/' }) + 1);
            }
            }
            catch { }
            return name;
        }
        /// <summary>
        /// Decides whether a new path is the far end of a move. It searches tempDeleteEventPath,
        /// which maps recently deleted paths to the tick count of their delete event, for an entry
        /// with the same last name component. A match no older than deleteEventWaitMSec goes to
        /// moveProcess and true is returned; otherwise, or on any exception, the result is false.
        /// With a 1000 ms wait, "C:\A\doc" deleted and "C:\B\doc" created 300 ms later counts as a
        /// move.
        /// </summary>
        public bool checkIsMoveEvent(string path)
        {
            try
            {
                if (tempDeleteEventPath.Count > 0)
                {
                    string name = "";
                    string[] array;
                    if (path.EndsWith("\\"))
                    {
                        path = path.Substring(0, path.LastIndexOf("\\"));
                    }
                    
                    if (path.EndsWith("\\"))
                    {
                        array = path.Substring(0, path.Length - 1).Split('\\');
                    }
                    else
                    {
                        array = path.Split('\\');
                    }
                    name = array[array.Length - 1];

                    bool isExist = false;

                        foreach (object Key in tempDeleteEventPath.Keys)
                        {
                            string headname = "";
                            headname = (string)Key;

                            string[] array2 = null;
                            if (headname.EndsWith("\\"))
                            {
                                array2 = headname.Substring(0, headname.Length - 1).Split('\\');
                            }
                            else
                            {
                                array2 = headname.Split('\\');
                            }
                            if (array2[array2.Length - 1] == name)
                            {
                                long waittime = (long)tempDeleteEventPath[Key];
                                // One tick is 100 ns, so a difference of 3,000,000 ticks is 300
                                // ms.
                                TimeSpan ts = new TimeSpan(DateTime.Now.Ticks - waittime);

                                if (ts.TotalMilliseconds <= deleteEventWaitMSec)
                                {
                                    // moveProcess removes this entry from tempDeleteEventPath, and
                                    // the break right after it stops the enumeration before the
                                    // changed collection is read again.
                                    moveProcess(headname, path);
                                    isExist = true;
                                    break;
                                }

                            }
                        }
                    return isExist;
                }
                return false;
            }
            catch
            {
            }
            return false;
        }

        /// <summary>
        /// Completes a move from path to toPath on the server and in the mirror. A trailing
        /// backslash is trimmed, giving newPath, and the text before the last backslash gives the
        /// target parent: "C:\B\doc\" yields "C:\B\doc" and "C:\B". That parent's FOLDER_ID in the
        /// mirror is the server target.
        /// </summary>
        public void moveProcess(string path, string toPath)
        {
            string oldparentID = "";
            try
            {
                if (toPath.EndsWith("\\"))
                {
                    toPath = toPath.Substring(0, toPath.Length - 1);
                }
            }
            catch
            { }
            string newPath = toPath;

            try
            {
                // If toPath has no backslash, Substring throws and toPath stays equal to newPath.
                toPath = toPath.Substring(0, toPath.LastIndexOf("\\"));
            }
            catch { }

            // The server ID of the deleted folder, stored when the delete event was queued; a
            // move the host hands on as it happens takes the folder's or file's ID from the mirror.
            oldparentID = (string)tempDeletePathID[path];
            string type = "FOLDER";
            // A null here means no ID was stored. The item is then a folder if the mirror has a
            // FOLDER_ID for path, otherwise a file with its FILE_ID.
            if (oldparentID == null)
            {
                oldparentID = getMirrorValue("FOLDER_ID", path);
                if (oldparentID == "")
                {
                    type = "FILE";
                    oldparentID = getMirrorValue("FILE_ID", path);
                }
            }

            // The owner user is taken from the old path, and the server move uses that user's ID.
            string oldUserID = GetspecialFolderUerId(path);
            if (MoveFolderFile(type, oldparentID, getMirrorValue("FOLDER_ID", toPath), oldUserID))
            {
                // The mirror entries follow the item to its new path, as a rename moves them.
                if (type == "FOLDER")
                {
                    renameMirror(path, newPath);
                }
                else
                {
                    // A file has no mirror folder of its own, so its modified time is copied into
                    // the INI of the new parent and blanked in the old one.
                    setMirrorValue("FILE_MODIFIEDTIME", newPath, getMirrorValue("FILE_MODIFIEDTIME", path));
                    setMirrorValue("FILE_MODIFIEDTIME", path, "");
                }
                // The server ID is recorded under the new path and cleared under the old path,
                // keeping one mirror entry per item.
                setMirrorValue(type + "_ID", newPath, oldparentID);
                setMirrorValue(type + "_ID", path, "");
                logger.addHistory("move:" + path + " -> " + newPath, "OK", false);
            }


            // The pending delete is dropped whether or not the server move succeeded, so
            // checkIsMoveEvent can no longer match it.
            tempDeletePathID.Remove(path);
            tempDeleteEventPath.Remove(path);
        }
    }
}
