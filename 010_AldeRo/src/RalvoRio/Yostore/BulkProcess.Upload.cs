/*
 * Decides whether a scheduled backup falls outside its allowed time window, asks the server
 * whether an entry still sits under an expected parent folder, and uploads one local file while
 * keeping the local mirror records in step. The upload path runs local checks first: backup rules,
 * enable flags, the schedule window, whether the file changed, and size. It then copies the file
 * to a temporary path, hands that copy to a fresh webUpload object and retries until the server
 * answers. Finally it maps the server status to an integer result and updates mirror values,
 * recent-file lists, counters and the problem-file list. The methods share instance state such as
 * etagString, tokenString, lostFileList, SURL1 and the upload counters, and the upload both reads
 * and writes etagString.
 */
using Obsaza.Utility;
using WeldeBex;
using Microsoft.Win32;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Management;
using System.Runtime.InteropServices;
using System.Threading;
using System.Web;
using System.Windows.Forms;
using System.Xml;

namespace RalvoRio.Yostore
{
    internal partial class BulkProcess
    {
        /// <summary>
        /// Returns true when a backup should be dropped because the current time lies outside the
        /// schedule stored under the user's BackupSetting registry key. Days are a comma-separated
        /// list of digits 1 to 7, and times are "HH:mm" strings compared as text. The window may
        /// lie within one day or cross midnight.
        /// </summary>
        private bool checkIfNeedDropBackupBecauseofScheduleStopTime()
        {
            // The schedule is consulted only when DisableBackupAutomation is "1". With any other
            // value the method falls through to the final return false, so the backup is never
            // dropped on schedule grounds.
            if (getAutomation("DisableBackupAutomation") == "1")
            {
                RegistryKey registryKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath(string.Concat("Software\\OBSAZA\\OmniStore\\YoStore\\", userID, "\\BackupSetting")));
                string backupDays;
                string startTime;
                string stopTime;
                // If reading any of the three values throws, all three fall back to the widest
                // schedule: every day, from 00:00 to 23:59.
                try
                {
                    backupDays = (string)registryKey.GetValue("BackupDay");
                    startTime = (string)registryKey.GetValue("BackupStartTime");
                    stopTime = (string)registryKey.GetValue("BackupStopTime");
                }
                catch
                {
                    backupDays = "1,2,3,4,5,6,7";
                    startTime = "00:00";
                    stopTime = "23:59";
                }
                registryKey.Close();
                registryKey = null;
                // GetValue returns null for a value name that is absent, so each setting is
                // defaulted on its own when only some values are stored.
                if (backupDays == null)
                {
                    backupDays = "1,2,3,4,5,6,7";
                }
                if (startTime == null)
                {
                    startTime = "00:00";
                }
                if (stopTime == null)
                {
                    stopTime = "23:59";
                }
                // DayOfWeek numbers Sunday as 0, so Sunday is remapped to 7. This gives Monday=1
                // through Sunday=7, matching the digits stored in BackupDay.
                string today = Convert.ToString((int)DateTime.Now.DayOfWeek);
                if (today == "0")
                {
                    today = "7";
                }
                // Both parts are zero-padded, for example 9:05 becomes "09:05", so text comparison
                // orders times correctly. This holds only if the registry times are zero-padded
                // too: an unpadded "9:00" would sort after "10:00".
                string now = $"{DateTime.Now.Hour:00}" + ":" + $"{DateTime.Now.Minute:00}";
                // An equal start and stop time, such as "00:00" and "00:00", is read as an all-day
                // window. The result then depends only on whether today is a listed day.
                if (startTime == stopTime)
                {
                    // BackupDay is searched as plain text. With single digits separated by commas,
                    // "3" is found in "1,3,5" and not in "1,2,4".
                    return !backupDays.Contains(today);
                }
                // Here the window lies within one day, for example 08:00–18:00. At 12:30 on a
                // listed day the backup is kept (false). At 19:00, or on an unlisted day, it is
                // dropped (true).
                if (string.Compare(stopTime, startTime) >= 0)
                {
                    if (backupDays.Contains(today))
                    {
                        if (string.Compare(now, startTime) >= 0 && string.Compare(now, stopTime) <= 0)
                        {
                            return false;
                        }
                        return true;
                    }
                    return true;
                }
                // Here stop sorts before start, so the window crosses midnight, for example
                // 22:00–06:00. At 23:00 the time is in the evening part that began today, so only
                // today's day number matters.
                if (string.Compare(now, startTime) >= 0)
                {
                    if (backupDays.Contains(today))
                    {
                        return false;
                    }
                    return true;
                }
                // In the early-morning part of a window that crosses midnight (for example 02:00
                // with window 22:00–06:00), the code checks whether the day before today, the day
                // the window opened, is in the list.
                if (string.Compare(now, stopTime) <= 0)
                {
                    // Days are numbered 1 to 7 with Sunday as 7, so 1 - 1 wraps to 7.
                    int previousDay = Convert.ToInt16(today) - 1;
                    if (previousDay == 0)
                    {
                        previousDay = 7;
                    }
                    if (backupDays.Contains(Convert.ToString(previousDay)))
                    {
                        return false;
                    }
                    return true;
                }
                // Reached when the time lies between the stop and start of a midnight-crossing
                // window, such as 12:00 with 22:00–06:00. The backup is dropped.
                return true;
            }
            return false;
        }

        /// <summary>
        /// Reads the same registry schedule with the same defaults, but treats the window as lying
        /// within a single day. A window like 22:00–06:00 therefore matches no time of day, so on
        /// every day it returns true.
        /// </summary>
        private bool checkIfNeedDropBackupBecauseofScheduleStopTimeOld()
        {
            if (getAutomation("DisableBackupAutomation") == "1")
            {
                RegistryKey registryKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath(string.Concat("Software\\OBSAZA\\OmniStore\\YoStore\\", userID, "\\BackupSetting")));
                string backupDays;
                string startTime;
                string stopTime;
                try
                {
                    backupDays = (string)registryKey.GetValue("BackupDay");
                    startTime = (string)registryKey.GetValue("BackupStartTime");
                    stopTime = (string)registryKey.GetValue("BackupStopTime");
                }
                catch
                {
                    backupDays = "1,2,3,4,5,6,7";
                    startTime = "00:00";
                    stopTime = "23:59";
                }
                registryKey.Close();
                registryKey = null;
                if (backupDays == null)
                {
                    backupDays = "1,2,3,4,5,6,7";
                }
                if (startTime == null)
                {
                    startTime = "00:00";
                }
                if (stopTime == null)
                {
                    stopTime = "23:59";
                }
                string today = Convert.ToString((int)DateTime.Now.DayOfWeek);
                if (today == "0")
                {
                    today = "7";
                }
                string now = $"{DateTime.Now.Hour:00}" + ":" + $"{DateTime.Now.Minute:00}";
                // Today's number is tested as a substring of the comma-separated day list. A
                // backup is kept only when the day is listed and start ≤ now ≤ stop in text order.
                if (backupDays.Contains(Convert.ToString(today)))
                {
                    if (string.Compare(now, startTime) >= 0 && string.Compare(now, stopTime) <= 0)
                    {
                        return false;
                    }
                    return true;
                }
                return true;
            }
            return false;
        }

        /// <summary>
        /// Asks the server for the entry's info and compares the parent it reports with parentid.
        /// Returns 1 when both are numeric and equal. Returns 2 when they differ or the server
        /// answers status 218 or 219. Returns 3 when the answer cannot be decided: empty id, empty
        /// parentid, a non-numeric parent, any other status, or any exception.
        /// </summary>
        public int checkIfFileOrFolderInCloud(string isFolder, string id, bool isBackup, string parentid, string inUserId)
        {
            // Without an entry id no request is sent, and the result is reported as undecided.
            if (string.IsNullOrEmpty(id))
            {
                return 3;
            }
            try
            {
                string request;
                // The request names the owning user. An empty inUserId, or one equal to the
                // signed-in userID, sends userID; any other value sends that other user's id. The
                // rest of the XML body is the same in both cases.
                if (string.IsNullOrEmpty(inUserId) || inUserId == userID)
                {
                    request = "<getentryinfo><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><entryid>" + id + "</entryid><isfolder>" + isFolder + "</isfolder><userid>" + userID + "</userid></getentryinfo>";
                }
                else
                {
                    request = "<getentryinfo><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><entryid>" + id + "</entryid><isfolder>" + isFolder + "</isfolder><userid>" + inUserId + "</userid></getentryinfo>";
                }
                string response = postData(SURL1.infoRelayURL + "/fsentry/getentryinfo/", request, isBackup);
                // The status is found by a text search on the raw response before any XML parsing.
                // Only a status-0 answer is parsed for its parent node.
                if (response.IndexOf("<status>0</status>") != -1)
                {
                    XmlDocument xmlDocument = new XmlDocument();
                    xmlDocument.XmlResolver = null;
                    xmlDocument.LoadXml(response);
                    string serverParentId = xmlDocument.SelectNodes("getentryinfo").Item(0).SelectNodes("parent")
                        .Item(0)
                        .InnerText;
                    // parentid is checked only after the server call. A null parentid throws here,
                    // and the outer catch turns that into 3.
                    if (string.IsNullOrEmpty(parentid.Trim()))
                    {
                        return 3;
                    }
                    // An equality check is made only between two numeric ids. If either side is
                    // not numeric, the answer is 3 rather than a mismatch.
                    if (this.IsNumeric(parentid) && this.IsNumeric(serverParentId))
                    {
                        if (parentid != serverParentId)
                        {
                            return 2;
                        }
                        return 1;
                    }
                    return 3;
                }
                // Statuses 218 and 219 are both treated like a changed parent (2), not like an
                // undecided answer.
                if (response.IndexOf("<status>218</status>") != -1)
                {
                    return 2;
                }
                if (response.IndexOf("<status>219</status>") != -1)
                {
                    return 2;
                }
                return 3;
            }
            catch
            {
                return 3;
            }
        }

        /// <summary>
        /// Uploads one file and returns an integer outcome. 0 means uploaded. -1000 means unchanged
        /// and skipped. -999 means skipped, stopped or failed. -218 means a non-integer parent id.
        /// -10 means the temporary copy failed. 221 means too large. Other positive values pass
        /// server statuses through, such as 218, 220, 224, 226, 242, 271, 552, 553 or whatever
        /// status a failed upload reply carries. The caller supplies the temporary path in
        /// UploadTempFilePath.
        /// </summary>
        public int uploadFile_O(string fileFullPath, string parentFolderID, bool isBackup, bool computeStat, bool lastFile, bool isTriggered, string UploadTempFilePath)
        {
            // When computeStat is true, both the parent-id check and the enable and schedule
            // checks below are skipped. Only the rule checks and the file checks still apply.
            if (!computeStat)
            {
                try
                {
                    // The parsed value is discarded. The call only proves that parentFolderID
                    // parses as a 32-bit integer; for example "abc" or "" ends in -218.
                    Convert.ToInt32(parentFolderID);
                }
                catch
                {
                    logger.debugLog("ERROR!", "parentFolderID error: " + parentFolderID);
                    return -218;
                }
            }
            if (!CheckBackupRules(fileFullPath))
            {
                logger.debugLog("ERROR", "file not in rules" + fileFullPath);
                return -999;
            }
            // The exclusion list is consulted only for backup uploads. Sync uploads pass through
            // it untouched.
            if (isBackup && CheckBackupExcluRule(fileFullPath))
            {
                logger.debugLog("INFO", fileFullPath + " is backup file and is in exclude list, abort uploading.");
                return -999;
            }
            // Each refusal clears the locked-file marker through setLockedFile("") before
            // returning -999, so no file stays marked as in progress. The schedule check drops
            // only backups whose time is outside the window computed by
            // checkIfNeedDropBackupBecauseofScheduleStopTime.
            if (!computeStat)
            {
                if (!getBackupEnable())
                {
                    setLockedFile("", isBackup);
                    return -999;
                }
                if (!getRealBackEnable() & isBackup)
                {
                    setLockedFile("", isBackup);
                    return -999;
                }
                if (getDisableSync() && !isBackup)
                {
                    setLockedFile("", isBackup);
                    return -999;
                }
                if (checkIfNeedDropBackupBecauseofScheduleStopTime() & isBackup)
                {
                    setLockedFile("", isBackup);
                    return -999;
                }
            }
            string newFileID = "";
            string uploadResponse = "";
            // The owning user of the folder the file lives in. It selects which user id is sent to
            // the server for lookups and the upload.
            string folderUserId = GetspecialFolderUerId(fileFullPath);
            if (!File.Exists(fileFullPath))
            {
                setLockedFile("", isBackup);
                logger.debugLog("INFO", "file does not exist, abort this upload");
                return -999;
            }
            FileInfo fileInfo = new FileInfo(fileFullPath);
            _ = fileInfo.Length;
            string tempFilePath = UploadTempFilePath;
            string fileName = Path.GetFileName(fileFullPath);
            // Mirror values hold what the last successful upload recorded for this path. The
            // values read are the stored modification time, the server file id, and a do-not-sync
            // marker.
            string modifiedTime = getMirrorValue("FILE_MODIFIEDTIME", fileFullPath);
            string mirrorFileID = getMirrorValue("FILE_ID", fileFullPath);
            string mirrorValue = getMirrorValue("FILE_NOTSYNC", fileFullPath);
            string localModifiedTime = "";
            // A do-not-sync mark only holds while the file keeps the same modification time. If
            // the time has changed, the mark and presentation are reset and the upload goes ahead;
            // if not, the file is skipped.
            if (mirrorValue == "DO_NOT_SYNC_THIS_FILE" && !computeStat)
            {
                logger.debugLog("INFO", "DO_NOT_SYNC_THIS_FILE:" + fileFullPath);
                if (modifiedTime != Convert.ToString(Convert.ToUInt64((fileInfo.LastWriteTimeUtc - unix_start_time).TotalSeconds)))
                {
                    setMirrorValue("FILE_NOTSYNC", fileFullPath, "");
                    setMirrorValue("PRESENTATION", fileFullPath, "0");
                }
                else
                {
                    fileInfo = null;
                    setLockedFile("", isBackup);
                    return -999;
                }
            }
            try
            {
                // Times are stored as whole seconds between unix_start_time and the UTC last write
                // time, written as a decimal string. If conversion fails, for example because the
                // difference is negative and ToUInt64 overflows, the value stays "" and only the
                // log records it.
                localModifiedTime = Convert.ToString(Convert.ToUInt64((fileInfo.LastWriteTimeUtc - unix_start_time).TotalSeconds));
            }
            catch
            {
                logger.debugLog("ERROR", "Invalid integer conversion.");
            }
            bool needForceUpload = false;
            // A file whose mirror id appears in lostFileList is forced through even when
            // unchanged. The flag also reaches webUpload as isLostFile and decides the clean-up
            // after success or failure.
            if (lostFileList.Count > 0)
            {
                foreach (string lostFile in lostFileList)
                {
                    if (mirrorFileID == lostFile)
                    {
                        logger.debugLog("INFO", "L file found:" + mirrorFileID);
                        needForceUpload = true;
                        break;
                    }
                }
            }
            // Matching stored and current seconds, for example both "1000", means the file has not
            // changed since the last upload. The presentation is raised to 1 if needed and -1000
            // is returned without contacting the upload server.
            if (modifiedTime == localModifiedTime && !needForceUpload)
            {
                fileInfo = null;
                if (getPresentation(fileFullPath) != "1")
                {
                    logger.debugLog("INFO", "file is not modified but presentation is not 1, set to 1:" + fileFullPath);
                    changePresentation(fileFullPath, "1", isBackup, true);
                }
                setLockedFile("", isBackup);
                return -1000;
            }
            logger.debugLog("DEBUG", "modifiedTime = " + modifiedTime);
            logger.debugLog("DEBUG", "localModifiedTime = " + localModifiedTime);
            setMirrorValue("FILE_NOTSYNC", fileFullPath, "");
            // An empty etag is replaced with "system.new" before any request uses it. The field is
            // shared, so later requests from this instance see the same value.
            if (etagString == "")
            {
                etagString = "system.new";
            }
            string lastWriteSeconds = Convert.ToString(Convert.ToUInt64((fileInfo.LastWriteTimeUtc - unix_start_time).TotalSeconds));
            fileInfo = null;
            // Defaults used for a brand-new server file: head version "1" and the file id
            // "system.new". Both are replaced further down when the server already knows the file.
            string headVersion = "1";
            string uploadFileID = "system.new";
            if (getPresentation(fileFullPath) == "0")
            {
                changePresentation(fileFullPath, "0", isBackup, true);
            }
            if (ShowAllLog)
            {
                logger.debugLog("INFO", "uploadFile Start 1 - " + fileName);
            }
            try
            {
                XmlDocument xmlDocument = new XmlDocument();
                xmlDocument.XmlResolver = null;
                // getCurrentFileID signals a failed lookup with the literal "NETWORK_ERROR" rather
                // than an exception. An empty string is treated as "not on the server".
                string currentFileID = getCurrentFileID(parentFolderID, fileName, folderUserId);
                if (currentFileID == "NETWORK_ERROR")
                {
                    logger.debugLog("ERROR", "network error. fetch fileid from server failed.");
                    setLockedFile("", isBackup);
                    return -999;
                }
                // The mirror's stored id is reused as the upload target only when the server also
                // reports a current id for this name under the parent. Otherwise the upload is
                // sent as a new file.
                if (mirrorFileID != "" && currentFileID != "")
                {
                    if (ShowAllLog)
                    {
                        logger.debugLog("INFO", "uploadFile Start 2 - " + fileName);
                    }
                    if (!string.IsNullOrEmpty(mirrorFileID) && currentFileID != "")
                    {
                        uploadFileID = mirrorFileID;
                    }
                }
                logger.debugLog("INFO", "prepare to upload a file :" + fileFullPath);
                // The presentation is set to 0 for the whole upload and raised back to 1 only
                // after mirror values are written on success. An interrupted upload therefore
                // leaves the file marked as not synced.
                changePresentation(fileFullPath, "0", isBackup, true);
                updateOnProcessingFileValue("OnProcessingUploadFile", "FilePath", fileFullPath);
                updateOnProcessingFileValue("OnProcessingUploadFile", "FileSize", getFileSize(fileFullPath).ToString());
                if (isBackup)
                {
                    updateOnProcessingFileValue("OnProcessingUploadFile", "isBackup", "1");
                }
                else
                {
                    updateOnProcessingFileValue("OnProcessingUploadFile", "isBackup", "0");
                }
                updateOnProcessingFileValue("OnProcessingUploadFile", "addTotal", "");
                if (isBackup)
                {
                    updateOnProcessingFileValue("OnProcessingBackupFile", "FilePath", fileFullPath);
                    updateOnProcessingFileValue("OnProcessingBackupFile", "FileSize", getFileSize(fileFullPath).ToString());
                }
                else if (fileFullPath.ToLower().StartsWith(mainSyncFolderPath.ToLower()))
                {
                    updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "Direction", "UPLOAD");
                    updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "FilePath", fileFullPath);
                    updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "FileSize", getFileSize(fileFullPath).ToString());
                }
                string fileAttributes = "";
                FileInfo currentFileInfo = new FileInfo(fileFullPath);
                // The attribute set is sent as lower-cased text, for example "archive" or
                // "readonly, archive", inside the finfo element of the upload attributes.
                fileAttributes = currentFileInfo.Attributes.ToString().ToLower();
                try
                {
                    // maxfilesize is in megabytes: 1048576 is 2^20 bytes. With maxfilesize "50"
                    // the limit is 52,428,800 bytes, and a larger file returns 221 before any copy
                    // or upload. A value of 0 or less disables the check. A non-numeric value
                    // throws, is only logged, and the upload continues.
                    if (long.Parse(maxfilesize) > 0L && getFileSize(fileFullPath) > long.Parse(maxfilesize) * 1048576L)
                    {
                        logger.debugLog("INFO", "local file size check status 221.");
                        if (isBackup)
                        {
                            updateProblemFileList(fileFullPath, "221", ProblemFilesType.backup);
                        }
                        else
                        {
                            updateProblemFileList(fileFullPath, "221", ProblemFilesType.sync_scan_local);
                        }
                        return 221;
                    }
                }
                catch (Exception ex)
                {
                    logger.debugLog("ERROR", "local handle 221 status error, message = " + ex.Message + ", stack trace = " + ex.StackTrace);
                }
                DateTime tempLastWriteTime;
                try
                {
                    // The upload works from a copy, not the live file, so later edits do not
                    // change the bytes being sent. The copy's write time is kept for the
                    // comparison at the end. File.Copy without an overwrite flag throws when the
                    // temporary path already exists, and any copy error ends in -10 with a
                    // problem-list entry.
                    File.Copy(fileFullPath, tempFilePath);
                    tempLastWriteTime = File.GetLastWriteTime(tempFilePath);
                    File.SetAttributes(tempFilePath, FileAttributes.Normal);
                }
                catch (Exception ex2)
                {
                    logger.debugLog("ERROR", "copy temp file error, message = " + ex2.Message + ", stack trace = " + ex2.StackTrace);
                    if (isBackup)
                    {
                        updateProblemFileList(fileFullPath, "-10", ProblemFilesType.backup);
                    }
                    else
                    {
                        updateProblemFileList(fileFullPath, "-10", ProblemFilesType.sync_scan_local);
                    }
                    xmlDocument = null;
                    setLockedFile("", isBackup);
                    return -10;
                }
                if (ShowAllLog)
                {
                    logger.debugLog("INFO", "uploadFile webupload Start  - " + fileName);
                }
                bool uploaded = false;
                int retryCount = 0;
                string hashValue = "";
                // Retries until the server gives any non-empty response. A stop request or the
                // source file vanishing ends the loop. Once retryCount passes ErrMaxRetryCount the
                // upload is abandoned.
                while (!uploaded)
                {
                    // A fresh uploader is built for each attempt and loaded with session, product
                    // and special-folder state from this instance. Its SURL1 connection-failure
                    // flag and hashValue are read back after the call.
                    webUpload webUpload = new webUpload(ref PF, ref logger);
                    webUpload.strWorkID = strWorkID;
                    webUpload.ShowAllLog = ShowAllLog;
                    webUpload.PrivateOpenIDLogin = PrivateOpenIDLogin;
                    webUpload.PrivateSAMLLogin = PrivateSAMLLogin;
                    webUpload.strProductFullName = strProductFullName;
                    webUpload.strPanelAPFileName = strPanelAPFileName;
                    webUpload.strProductName = strProductName;
                    // The single lastWriteSeconds value is sent as creation, last-access,
                    // last-write and sync-check time alike. The machine name is sent
                    // base64-encoded.
                    webUpload.attributeString = "<creationtime>" + lastWriteSeconds + "</creationtime><lastaccesstime>" + lastWriteSeconds + "</lastaccesstime><lastwritetime>" + lastWriteSeconds + "</lastwritetime><finfo>" + fileAttributes + "</finfo><x-timeforsynccheck>" + lastWriteSeconds + "</x-timeforsynccheck><x-machinename>" + SimpleBase64.Encode(getMachineName()) + "</x-machinename>";
                    webUpload.userID = userID;
                    webUpload.inUserId = folderUserId;
                    webUpload.tokenString = tokenString;
                    // The uploader reads bytes from the temporary copy. The original path goes
                    // along separately as originalFilePath.
                    webUpload.filePath = tempFilePath;
                    webUpload.originalFilePath = fileFullPath;
                    logger.debugLog("INFO", "webupload.originalFilePath:" + webUpload.originalFilePath);
                    webUpload.fileName = fileName;
                    webUpload.base64FileName = SimpleBase64.Encode(fileName);
                    webUpload.parentFolderID = parentFolderID;
                    webUpload.progressValue = 0;
                    // Either the reused mirror id or "system.new", as chosen above.
                    webUpload.fileID = uploadFileID;
                    logger.debugLog("INFO", "webupload.fileID:" + webUpload.fileID);
                    webUpload.sid = GetSID(isBackup);
                    webUpload.stringProgKey = stringProgKey;
                    webUpload.isBackup = isBackup;
                    webUpload.versionString = versionString;
                    webUpload.stringManufacturer = stringManufacturer;
                    webUpload.stringProductName = stringProductName;
                    webUpload.SURL1 = SURL1;
                    webUpload.inlastCommand = OBPD.LastCommand;
                    webUpload.mainSyncFolderPath = mainSyncFolderPath;
                    webUpload.specialFolderDisplayList = specialFolderDisplayList;
                    webUpload.specialFolderIDList = specialFolderIDList;
                    webUpload.specialFolderListCount = specialFolderListCount;
                    webUpload.specialFolderLocalPathList = specialFolderLocalPathList;
                    webUpload.specialFolderLastChangeSeq = specialFolderLastChangeSeq;
                    webUpload.isLostFile = needForceUpload;
                    logger.debugLog("INFO", "webupload uploadAFile");
                    uploadResponse = webUpload.uploadAFile();
                    // A connection failure seen by the uploader is copied onto this instance's
                    // SURL1 flag. The flag is only ever set to true here, never cleared.
                    if (webUpload.SURL1.inwebRelayURL_lastConnFail)
                    {
                        SURL1.inwebRelayURL_lastConnFail = true;
                    }
                    hashValue = webUpload.hashValue;
                    webUpload = null;
                    // An empty string is the only failure signal here. Any non-empty reply,
                    // including an error status, ends the loop and is examined below.
                    if (uploadResponse != "")
                    {
                        uploaded = true;
                    }
                    else
                    {
                        retryCount++;
                        if (isStopOpNow(isBackup))
                        {
                            setLockedFile("", isBackup);
                            return -999;
                        }
                        if (!File.Exists(fileFullPath))
                        {
                            setLockedFile("", isBackup);
                            logger.debugLog("INFO", "file does not exist, abort this upload");
                            return -999;
                        }
                        // Every failed attempt increments retryCount before this test. With
                        // ErrMaxRetryCount = 3, attempts 1 to 3 each sleep ErrRetrySleepSec
                        // seconds, and the fourth failure makes retryCount 4 and returns -999.
                        // That gives ErrMaxRetryCount + 1 attempts in total.
                        if (retryCount <= ErrMaxRetryCount)
                        {
                            Thread.Sleep(ErrRetrySleepSec * 1000);
                        }
                        else
                        {
                            setLockedFile("", isBackup);
                            return -999;
                        }
                    }
                }
                retryCount = 0;
                // The reply is parsed before the status checks. A reply that is not well-formed
                // XML throws here, and the outer catch returns -999.
                xmlDocument.LoadXml(uploadResponse);
                if (ShowAllLog)
                {
                    logger.debugLog("Info", "uploadFile1 responseXML:" + uploadResponse);
                }
                // For 271 and 220, the temporary copy is deleted and the upload-transaction
                // registry entry for this path and hash is removed. Errors from that removal are
                // ignored, and the status is returned as the result.
                if (uploadResponse.IndexOf("<status>271</status>") != -1)
                {
                    logger.debugLog("ERROR", "Server return 271. Processing error handling...");
                    xmlDocument = null;
                    File.Delete(tempFilePath);
                    try
                    {
                        ClearTransID(fileFullPath, hashValue);
                    }
                    catch
                    {
                    }
                    return 271;
                }
                if (uploadResponse.IndexOf("<status>220</status>") != -1)
                {
                    logger.debugLog("ERROR", "Server return 220. Processing error handling...");
                    xmlDocument = null;
                    File.Delete(tempFilePath);
                    try
                    {
                        ClearTransID(fileFullPath, hashValue);
                    }
                    catch
                    {
                    }
                    return 220;
                }
                if (uploadResponse.IndexOf("<status>221</status>") != -1)
                {
                    logger.debugLog("ERROR", "Server return 221. Processing error handling...");
                    xmlDocument = null;
                    File.Delete(tempFilePath);
                    try
                    {
                        // A server-side 221 is recorded in the problem list as "-221:" followed by
                        // the local size in bytes. This sets it apart from the local size check,
                        // which records plain "221".
                        updateProblemFileList(fileFullPath, "-221:" + getFileSize(fileFullPath), ProblemFilesType.sync_scan_local);
                        ClearTransID(fileFullPath, hashValue);
                    }
                    catch
                    {
                    }
                    return 221;
                }
                // Status 224 stops sync and real-time backup for the whole client, not just this
                // file. It clears the presentation of the file and its folder, sets the PC224
                // registry flag and shows MSG5. Result 224 is returned whether or not the registry
                // write succeeds.
                if (uploadResponse.IndexOf("<status>224</status>") != -1)
                {
                    logger.debugLog("ERROR", "Server return 224. Processing error handling...");
                    xmlDocument = null;
                    setMirrorValue("PRESENTATION", SystemIODirectoryGetName(fileFullPath), "0");
                    setMirrorValue("PRESENTATION", fileFullPath, "0");
                    setLockedFile("", isBackup);
                    setDisableSync(true);
                    setRealBackEnable(false);
                    File.Delete(tempFilePath);
                    try
                    {
                        Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\"), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue("PC224", "1");
                        sendBubbleMessage(MSG5);
                    }
                    catch
                    {
                        logger.debugLog("ERROR", "Server return 224.");
                        return 224;
                    }
                    return 224;
                }
                // For 242 the PC242 flag is set, and the business rule folders under the Rule key
                // are scanned for the first one whose path, built from Business_BusinessFolderPath
                // and EntryNameOrAlias, prefixes the file path case-insensitively. That folder
                // path, not the file, goes into the problem list.
                if (uploadResponse.IndexOf("<status>242</status>") != -1)
                {
                    logger.debugLog("ERROR", "Server return 242.");
                    xmlDocument = null;
                    try
                    {
                        Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\"), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue("PC242", "1");
                        RegistryKey registryKey;
                        string ruleFolderPath = "";
                        try
                        {
                            registryKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\BackupSetting\\Business\\Rule"));
                            string[] subKeyNames = registryKey.GetSubKeyNames();
                            foreach (string name in subKeyNames)
                            {
                                try
                                {
                                    RegistryKey ruleKey = registryKey.OpenSubKey(name);
                                    ruleFolderPath = Business_BusinessFolderPath + ruleKey.GetValue("EntryNameOrAlias", "") + "\\";
                                }
                                catch
                                {
                                }
                                if (fileFullPath.ToLower(CultureInfo.CurrentUICulture).IndexOf(ruleFolderPath.ToLower(CultureInfo.CurrentUICulture)) == 0)
                                {
                                    break;
                                }
                            }
                        }
                        catch
                        {
                        }
                        updateProblemFileList(ruleFolderPath, "242", ProblemFilesType.sync_scan_local);
                    }
                    catch
                    {
                        logger.debugLog("ERROR", "Server return 242.");
                        return 242;
                    }
                    return 242;
                }
                // Status 226 sets the PC226 registry flag and shows MSG4. Result 226 is returned
                // whether or not that succeeds.
                if (uploadResponse.IndexOf("<status>226</status>") != -1)
                {
                    logger.debugLog("ERROR", "Server return 226. Processing error handling...");
                    xmlDocument = null;
                    File.Delete(tempFilePath);
                    try
                    {
                        Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\"), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue("PC226", "1");
                        sendBubbleMessage(MSG4);
                    }
                    catch
                    {
                        logger.debugLog("ERROR", "Server return 226.");
                        return 226;
                    }
                    return 226;
                }
                // Both statuses delete the temporary copy and return the code found, with 552
                // checked first.
                if (uploadResponse.IndexOf("<status>552</status>") != -1 || uploadResponse.IndexOf("<status>553</status>") != -1)
                {
                    logger.debugLog("ERROR", "Server return 552 553 . Processing error handling...");
                    xmlDocument = null;
                    File.Delete(tempFilePath);
                    if (uploadResponse.IndexOf("<status>552</status>") != -1)
                    {
                        return 552;
                    }
                    if (uploadResponse.IndexOf("<status>553</status>") != -1)
                    {
                        return 553;
                    }
                }
                // Status 218 is handled by wiping local knowledge of the parent folder: its folder
                // id, the presentation values and its mirror entry. Its presentation is then set
                // to 0. For a backup, when CheckPCFolder fails, PCFolderNotExist is called.
                if (uploadResponse.IndexOf("<status>218</status>") != -1)
                {
                    xmlDocument = null;
                    setMirrorValue("FOLDER_ID", SystemIODirectoryGetName(fileFullPath), "");
                    setMirrorValue("PRESENTATION", SystemIODirectoryGetName(fileFullPath), "");
                    setMirrorValue("PRESENTATION", fileFullPath, "");
                    setLockedFile("", isBackup);
                    File.Delete(tempFilePath);
                    deleteMirror(FSIO_GetFItemParentFolderPath(fileFullPath));
                    setMirrorValue("PRESENTATION", FSIO_GetFItemParentFolderPath(fileFullPath), "0");
                    if (isBackup && !CheckPCFolder())
                    {
                        PCFolderNotExist();
                    }
                    return 218;
                }
                // Any other non-zero reply counts as a failed upload. A forced lost-file upload is
                // reported through setClientUnrecoverableFile first. The numeric status is then
                // read from whichever of the three upload element names appears in the text and
                // returned as the result.
                if (uploadResponse.IndexOf("<status>0</status>") == -1)
                {
                    if (needForceUpload)
                    {
                        setClientUnrecoverableFile(uploadFileID, isBackup, folderUserId);
                    }
                    int status = 0;
                    try
                    {
                        XmlNodeList xmlNodeList = null;
                        if (uploadResponse.IndexOf("initbinaryupload") > -1)
                        {
                            xmlNodeList = xmlDocument.SelectNodes("initbinaryupload");
                        }
                        else if (uploadResponse.IndexOf("resumebinaryupload") > -1)
                        {
                            xmlNodeList = xmlDocument.SelectNodes("resumebinaryupload");
                        }
                        else if (uploadResponse.IndexOf("finishbinaryupload") > -1)
                        {
                            xmlNodeList = xmlDocument.SelectNodes("finishbinaryupload");
                        }
                        if (xmlNodeList == null)
                        {
                            status = -999;
                        }
                        else if (xmlNodeList.Count > 0)
                        {
                            // The status text is parsed as a 16-bit integer. A missing status node
                            // or non-numeric text lands in the catch and gives -999.
                            status = Convert.ToInt16(xmlNodeList.Item(0).SelectNodes("status").Item(0)
                                .InnerText);
                        }
                        else
                        {
                            status = -999;
                        }
                    }
                    catch
                    {
                        status = -999;
                    }
                    setLockedFile("", isBackup);
                    File.Delete(tempFilePath);
                    return status;
                }
                // On success the file id is read from finishbinaryupload when that element is
                // present, and otherwise from initbinaryupload.
                XmlNodeList resultNodes = xmlDocument.SelectNodes("finishbinaryupload");
                if (resultNodes.Count == 0)
                {
                    resultNodes = xmlDocument.SelectNodes("initbinaryupload");
                }
                // Only the first match is removed. The break right after Remove matters: advancing
                // a List enumerator after the list has changed throws InvalidOperationException.
                if (needForceUpload)
                {
                    foreach (string lostFile in lostFileList)
                    {
                        if (lostFile == mirrorFileID)
                        {
                            lostFileList.Remove(mirrorFileID);
                            break;
                        }
                    }
                }
                // Each recent-list entry is "name|local time|base64 machine name|base64 path".
                // Backups always count toward triggerBackupUploadFileCount. A sync upload counts
                // as triggered or scanned depending on isTriggered.
                if (isBackup)
                {
                    updateRecentBackupFileList(fileName + "|" + DateTime.Now + "|" + SimpleBase64.Encode(getMachineName()) + "|" + SimpleBase64.Encode(fileFullPath));
                    triggerBackupUploadFileCount++;
                }
                if (fileFullPath.ToLower().StartsWith(mainSyncFolderPath.ToLower()))
                {
                    updateRecentSyncFileList(fileName + "|" + DateTime.Now + "|" + SimpleBase64.Encode(getMachineName()) + "|" + SimpleBase64.Encode(fileFullPath));
                    if (isTriggered)
                    {
                        triggerMainSyncUploadFileCount++;
                    }
                    else
                    {
                        scanMainSyncUploadFileCount++;
                    }
                }
                else if (fileFullPath.ToLower().StartsWith(mainLocalCollaborationPath().ToLower()))
                {
                    updateRecentCollaborationFileList(fileName + "|" + DateTime.Now + "|" + SimpleBase64.Encode(getMachineName()) + "|" + SimpleBase64.Encode(fileFullPath));
                }
                else if (fileFullPath.ToLower().StartsWith(mainLocalTeamFolderPath().ToLower()))
                {
                    updateRecentTeamFileList(fileName + "|" + DateTime.Now + "|" + SimpleBase64.Encode(getMachineName()) + "|" + SimpleBase64.Encode(fileFullPath));
                }
                else if (fileFullPath.ToLower().StartsWith(mainLocalBusinessFolderPath().ToLower()))
                {
                    updateRecentBusinessFileList(Path.GetFileName(fileFullPath) + "|" + DateTime.Now + "|" + SimpleBase64.Encode(getMachineName()) + "|" + SimpleBase64.Encode(fileFullPath));
                }
                else
                {
                    // Files outside the known roots are matched against the special-folder paths.
                    // Only the first matching IE_FAVORITES entry updates the bookmark list, and
                    // its entry carries the display name instead of the file name.
                    for (int index = 0; index < specialFolderListCount; index++)
                    {
                        if (fileFullPath.ToLower().StartsWith(specialFolderLocalPathList[index].ToLower()) && specialFolderDisplayList[index] == "IE_FAVORITES")
                        {
                            updateRecentSyncBookmarkList(specialFolderDisplayList[index] + "|" + DateTime.Now + "|" + SimpleBase64.Encode(getMachineName()));
                            break;
                        }
                    }
                }
                // If neither upload element carries a fileid node, Item(0) yields null, the next
                // call throws, and the outer catch returns -999 before any mirror value is
                // written.
                newFileID = resultNodes.Item(0).SelectNodes("fileid").Item(0)
                    .InnerText;
                logger.debugLog("INFO", "upload file ok!:" + fileFullPath);
                try
                {
                    // A failed delete of the temporary copy is only logged. The upload still
                    // counts as successful and continues to the mirror updates.
                    File.Delete(tempFilePath);
                }
                catch (Exception ex3)
                {
                    logger.debugLog("ERROR", "program error, message = " + ex3.Message + ", stack trace = " + ex3.StackTrace);
                    xmlDocument = null;
                    setLockedFile("", isBackup);
                }
                // When the file already existed on the server, its entry info is fetched to
                // refresh the shared etagString and the head version. For a new file, or on a
                // non-zero status, headVersion stays "1".
                if (!string.IsNullOrEmpty(currentFileID))
                {
                    string entryInfoRequest;
                    if (string.IsNullOrEmpty(folderUserId) || userID == folderUserId)
                    {
                        entryInfoRequest = "<getentryinfo><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><entryid>" + currentFileID + "</entryid><isfolder>0</isfolder><userid>" + userID + "</userid></getentryinfo>";
                    }
                    else
                    {
                        entryInfoRequest = "<getentryinfo><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><entryid>" + currentFileID + "</entryid><isfolder>0</isfolder><userid>" + folderUserId + "</userid></getentryinfo>";
                    }
                    uploadResponse = postData(SURL1.infoRelayURL + "/fsentry/getentryinfo/", entryInfoRequest, isBackup);
                    if (uploadResponse.IndexOf("<status>0</status>") != -1)
                    {
                        xmlDocument.LoadXml(uploadResponse);
                        resultNodes = xmlDocument.SelectNodes("getentryinfo");
                        etagString = resultNodes.Item(0).SelectNodes("scrip").Item(0)
                            .InnerText;
                        headVersion = resultNodes.Item(0).SelectNodes("headversion").Item(0)
                            .InnerText;
                    }
                }
                // The stored modification time is read from the file as it is now, after the
                // upload, not from the copy. An edit made during the upload would therefore look
                // unchanged next time, which the tick comparison below guards against.
                currentFileInfo = new FileInfo(fileFullPath);
                setMirrorValue("FILE_MODIFIEDTIME", fileFullPath, Convert.ToString(Convert.ToUInt64((currentFileInfo.LastWriteTimeUtc - unix_start_time).TotalSeconds)));
                setMirrorValue("FILE_ID", fileFullPath, newFileID);
                setMirrorValue("FOLDER_ID", SystemIODirectoryGetName(fileFullPath), parentFolderID);
                setMirrorValue("FILE_LASTPROCESSINGTIME", fileFullPath, Convert.ToString(DateTime.Now));
                setMirrorValue("FILE_DEVICE", fileFullPath, SimpleBase64.Encode(getMachineName()));
                setMirrorValue("FILE_HEADVERSION", fileFullPath, headVersion);
                // The presentation returns to 1 only after the id, parent folder id, device and
                // head version have been written.
                changePresentation(fileFullPath, "1", isBackup, true);
                currentFileInfo = null;
                logger.debugLog("INFO", "modify presentation ok:" + fileFullPath);
                xmlDocument = null;
                setLockedFile("", isBackup);
                try
                {
                    // The live file's write time is compared with the copy's, in ticks. A
                    // difference means the source changed after it was copied, so its presentation
                    // is put back to 0. The result is still 0 because the upload itself succeeded.
                    DateTime currentLastWriteTime = File.GetLastWriteTime(fileFullPath);
                    if (currentLastWriteTime.Ticks != tempLastWriteTime.Ticks)
                    {
                        setPresentation(fileFullPath, "0", isBackup);
                        logger.debugLog("INFO", "Last modify times do not match. " + currentLastWriteTime.ToString() + " " + tempLastWriteTime.ToString());
                        return 0;
                    }
                }
                catch
                {
                    // If the times cannot be read, for example because the file was removed, the
                    // parent folder's presentation is set to 0 and the upload still returns 0.
                    logger.debugLog("ERROR", "Unable to compare last modified time for " + uploadTempPath + " and " + fileFullPath + ".");
                    setMirrorValue("PRESENTATION", SystemIODirectoryGetName(fileFullPath), "0");
                    return 0;
                }
                setLockedFile("", isBackup);
                return 0;
            }
            catch (Exception ex4)
            {
                logger.debugLog("ERROR", "program error 1, message = " + ex4.Message + ", stack trace = " + ex4.StackTrace);
                setLockedFile("", isBackup);
                return -999;
            }
        }

        /// <summary>
        /// Removes the upload-transaction subkey for a file and content hash. Any error, including
        /// a subkey that does not exist, is swallowed, so callers never see a failure.
        /// </summary>
        private void ClearTransID(string filePath, string hashValue)
        {
            try
            {
                // The path becomes a flat key name: "C:\a\b.txt" turns into "C:_a_b.txt". It is
                // then cut to its first 100 characters before the hash is appended to form the
                // subkey name.
                filePath = filePath.Replace("\\", "_").Replace("/", "_");
                if (filePath.Length > 100)
                {
                    filePath = filePath.Substring(0, 100);
                }
                RegistryKey registryKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\ECAREME\\OmniStore\\YoStore\\" + userID + "\\UploadTransaction"));
                registryKey.DeleteSubKeyTree(filePath + hashValue);
                registryKey.Close();
            }
            catch
            {
            }
        }
    }
}
