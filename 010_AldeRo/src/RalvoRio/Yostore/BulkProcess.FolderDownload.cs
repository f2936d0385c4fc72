/*
 * Downloads a server folder listing into a local directory tree and keeps a per-path mirror store,
 * read and written through getMirrorValue and setMirrorValue, in step with it.
 * downloadFolder_downloadFile walks the file nodes of a listing and filters them by contributor,
 * privilege characters, risk flags, size and extension. It then compares local, mirror and server
 * modified times to choose between downloading, deleting the server copy, clearing mirror data or
 * doing nothing. downloadFolder_downloadFolder walks the folder nodes, skips selectively unsynced
 * names, detects renamed folders, creates new ones and recurses through downloadFolder into
 * folders that exist or were just created. Both stop early when backup or sync is disabled, record
 * problem paths through updateProblemFileList, and lean on the directory helpers at the end, which
 * turn failures into empty results.
 */
using System;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Security;
using System.Security.Cryptography;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Windows.Forms;
using System.Xml;
using WebStorage;

namespace RalvoRio.Yostore
{
    partial class BulkProcess
    {
        /// <summary>
        /// Clears only the stored FILE_MODIFIEDTIME for the path and leaves FILE_ID and the other
        /// mirror values in place. The code treats a non-empty return from setMirrorValue as an
        /// error message. Only a message that mentions PathTooLongException is acted on: it is
        /// logged and the path is recorded with code -30 in the sync-from-server problem list. Any
        /// other failure message is ignored.
        /// </summary>
        private void ClearLocalMirrorInfoForWaitUpload(string fileFullPath)
        {
            string RtnMsg = "";
            RtnMsg = setMirrorValue("FILE_MODIFIEDTIME", fileFullPath, "");
            if (!String.IsNullOrEmpty(RtnMsg) && RtnMsg.IndexOf("PathTooLongException") >= 0)
            {
                logger.debugLog("ERROR", "downloadFile Error! PathTooLongException !" + fileFullPath);
                updateProblemFileList(fileFullPath, "-30", ProblemFilesType.sync_from_server);
            }
        }

        /// <summary>
        /// Walks up from ChildPath and writes PRESENTATION into each ancestor's mirror entry, one
        /// recursive call per level. The walk stops at the first ancestor whose stored PRESENTATION
        /// is null or empty, and that ancestor is left unchanged. Example: for C:\S\a\b\f.txt,
        /// where b and a hold "1" and S holds nothing, b and a get the new value and recursion ends
        /// at S.
        /// </summary>
        private void SetAllParentPRESENTATION(string ChildPath, string PRESENTATION)
        {
            string ThisPPath = "";
            ThisPPath = FSIO_GetFItemParentFolderPath(ChildPath);
            String ThisPStatus = getMirrorValue("PRESENTATION", ThisPPath);
            // This is the only end condition of the recursion: an ancestor with no stored
            // presentation marks the top of the chain that gets updated.
            if (String.IsNullOrEmpty(ThisPStatus))
            {
                return;
            }
            setMirrorValue("PRESENTATION", ThisPPath, PRESENTATION);
            SetAllParentPRESENTATION(ThisPPath, PRESENTATION);
        }

        /// <summary>
        /// Erases the mirror entries of a file or folder. The callers in this file run it only
        /// after deleteFolderFile has reported a successful server deletion. PRESENTATION is
        /// cleared for both kinds. A file also loses FILE_ID, FILE_MODIFIEDTIME, FILE_STAT,
        /// FILE_STAT2, FILE_DEVICE and FILE_LASTPROCESSINGTIME, while a folder loses FOLDER_ID.
        /// FromFunction only labels the log line.
        /// </summary>
        private void DeleteFitemChangeMirrorValue(bool isFile, string FullPath,string FromFunction)
        {

            //mirrorValue
            string tmp_mirrorValue_FileID = "";
            string tmp_mirrorValue_presentation = "";
            string tmp_mirrorValue_modifiedtime = "";
            string tmp_mirrorValue_stat = "";
            string tmp_mirrorValue_stat2 = "";
            string tmp_mirrorValue_device = "";
            string tmp_mirrorValue_lastprocessingtime = "";

            tmp_mirrorValue_presentation = setMirrorValue("PRESENTATION", FullPath, "");
            if (isFile)
            {
                tmp_mirrorValue_FileID = setMirrorValue("FILE_ID", FullPath, "");
                tmp_mirrorValue_modifiedtime = setMirrorValue("FILE_MODIFIEDTIME", FullPath, "");
                tmp_mirrorValue_stat = setMirrorValue("FILE_STAT", FullPath, "");
                tmp_mirrorValue_stat2 = setMirrorValue("FILE_STAT2", FullPath, "");
                tmp_mirrorValue_device = setMirrorValue("FILE_DEVICE", FullPath, "");
                tmp_mirrorValue_lastprocessingtime = setMirrorValue("FILE_LASTPROCESSINGTIME", FullPath, "");
            }
            else
            {
                tmp_mirrorValue_FileID = setMirrorValue("FOLDER_ID", FullPath, "");
            }
            // All return messages are joined so that one search finds a PathTooLongException from
            // any of the writes. Every write still runs even if an earlier one failed, and the
            // path is recorded once with code -30 rather than once per key.
            string mirrorRtnMsg= tmp_mirrorValue_FileID + tmp_mirrorValue_presentation + tmp_mirrorValue_modifiedtime + tmp_mirrorValue_stat + tmp_mirrorValue_stat2 + tmp_mirrorValue_device + tmp_mirrorValue_lastprocessingtime;
            if (!string.IsNullOrEmpty(mirrorRtnMsg))
            {
                if (mirrorRtnMsg.IndexOf("PathTooLongException") >= 0)
                {
                    logger.debugLog("ERROR", FromFunction +" setMirrorValue Error! PathTooLongException !" + FullPath);
                    updateProblemFileList(FullPath, "-30", ProblemFilesType.sync_from_server);
                }
            }
            
        }
        /// <summary>
        /// Processes one listing's file nodes against the local folder downloadPath and returns a
        /// download_F_Return. The status is op_stop_by_user or op_stop_drop_Sync_From_Server on an
        /// early stop, download_ok when no file error was counted, and unknown_Err otherwise or
        /// when an exception escapes the per-file handling. Files dropped by the filters are not
        /// counted as errors. A non-empty inUserId is passed to downloadFile and used as the
        /// getentryinfo userid in place of userID.
        /// </summary>
        public download_F_Return downloadFolder_downloadFile(string downloadPath, string stringID, string inUserId, ref System.Xml.XmlNodeList fileNodes, string inPrivilege, long FileSizeLimit, string FileExtLimit)
        {
            download_F_Return RetVal = new download_F_Return();

            // The status stays unknown_Err until the final decision or an early return, so leaving
            // through the outer catch reports unknown_Err.
            RetVal.status = download_F_status.unknown_Err;
            RetVal.FileSyncStausAllOK = true;
            RetVal.FolderSyncStausAllOK = true;

            XmlNodeList file_item = null;
            // Rights are computed once from inPrivilege and inUserId for the whole listing. They
            // only decide the branch for a file that exists locally but has no mirror FILE_ID.
            PrivilegeRight thisFPrivilegeRight = GetRightFromPrivilege(inPrivilege, inUserId);
            try
            {
                if (!(fileNodes == null))
                {
                    for (int i = 0; i <= fileNodes.Count - 1; i++)
                    {
                        //files裏面的contributor是文件上傳者,不是當前用戶,用來跳過文件不同步
                        string itemContributor = userID;
                        bool continue_by_contributor = true;
                        try
                        {
                            // Without a contributor element, Count is 0 and the contributor stays
                            // the current userID. An element with empty text also falls back to
                            // userID.
                            if (fileNodes[i].SelectNodes("contributor").Count > 0)
                            {
                                itemContributor = fileNodes[i].SelectNodes("contributor")[0].InnerText;
                                if (string.IsNullOrEmpty(itemContributor))
                                {
                                    itemContributor = userID;
                                }
                            }

                            // The second character of inPrivilege governs files of other
                            // contributors. For example, "10" keeps the user's own files and skips
                            // a file uploaded by another user. A null or one-character inPrivilege
                            // makes Substring throw; the empty catch swallows it and the file is
                            // kept at this step.
                            if (itemContributor != userID && inPrivilege.Substring(1, 1) == "0")
                            {
                                continue_by_contributor = false;
                            } 
                        }
                        catch { }
                        if (!continue_by_contributor)
                        {
                            if (ShowAllLog) logger.debugLog("INFO", "downloadFolder_downloadFile continue !CanRead");
                            continue;
                        }
                        string downloadFilePath = "";
                        string rawfilename = "";
                        // rawfilename is read outside any inner try. For a node without this
                        // element, the indexer returns null and the InnerText access throws. The
                        // outer catch then ends the whole listing with unknown_Err.
                        rawfilename = fileNodes[i].SelectNodes("rawfilename")[0].InnerText;
                        try
                        {
                            // A file with the risk flag is not downloaded: it is recorded with
                            // code -551D, its presentation is set to "500" and the loop moves on.
                            // If the element is missing, the null node throws, an error is logged
                            // and processing continues, so a missing flag counts as not flagged.
                            if (fileNodes[i].SelectNodes("isprivacyrisk")[0].InnerText == "1")
                            {
                                logger.debugLog("INFO", "downloadFolder_downloadFile isprivacyrisk:" + downloadPath + "  FIle:" + rawfilename);
                                logger.Log_ErrorEvent(LogHandler.ErrorEvent_Type.RiskFileSyncError, "File is Privacy risk download pass: " + downloadPath + "  FIle:" + rawfilename);
                                updateProblemFileList(downloadPath + "\\" + rawfilename, "-551D", ProblemFilesType.sync_from_server);
                                setPresentation(downloadPath + "\\" + rawfilename, "500",(triggerBackupStatus));
                                continue;
                            }
                        }
                        catch (Exception exc)
                        {
                            logger.debugLog("ERROR", "downloadFolder_downloadFile isprivacyrisk Error:" + exc.Message + " IN " + downloadPath + "  FIle:" + rawfilename);
                        }
                        try
                        {
                            // Same handling as the risk flag, with the same problem code -551D.
                            if (fileNodes[i].SelectNodes("isprivacysuspect")[0].InnerText == "1")
                            {
                                logger.debugLog("INFO", "downloadFolder_downloadFile isprivacysuspect:" + downloadPath + "  FIle:" + rawfilename);
                                logger.Log_ErrorEvent(LogHandler.ErrorEvent_Type.RiskFileSyncError, "File is Privacy suspect download pass: " + downloadPath + "  FIle:" + rawfilename);
                                updateProblemFileList(downloadPath + "\\" + rawfilename, "-551D", ProblemFilesType.sync_from_server);
                                setPresentation(downloadPath + "\\" + rawfilename, "500",(triggerBackupStatus));
                                continue;
                            }
                        }
                        catch (Exception exc)
                        {
                            logger.debugLog("ERROR", "downloadFolder_downloadFile isprivacysuspect Error:" + exc.Message + " IN " + downloadPath + "  FIle:" + rawfilename);
                        }
                        try
                        {
                            // The infection flag uses the same pattern but records code -550D and
                            // logs the virus event type. These three checks run before the size
                            // and extension filters, so a flagged file is reported even if its
                            // size would have excluded it.
                            if (fileNodes[i].SelectNodes("isinfected")[0].InnerText == "1")
                            {
                                logger.debugLog("INFO", "downloadFolder_downloadFile isinfected:" + downloadPath + "  FIle:" + rawfilename);
                                logger.Log_ErrorEvent(LogHandler.ErrorEvent_Type.VirusFileSyncError, "File is isinfected download pass: " + downloadPath + "  FIle:" + rawfilename);
                                updateProblemFileList(downloadPath + "\\" + rawfilename, "-550D", ProblemFilesType.sync_from_server);
                                setPresentation(downloadPath + "\\" + rawfilename, "500", (triggerBackupStatus));
                                continue;
                            }
                        }
                        catch (Exception exc)
                        {
                            logger.debugLog("ERROR", "downloadFolder_downloadFile isinfected Error:" + exc.Message + " IN " + downloadPath + "  FIle:" + rawfilename);
                        }
                        //進階版指定共用資料夾Privilege為讀寫，引用Team下Privilege為空
                        string thisFilePrivilege = "";
                        try
                        {
                            try
                            {
                                thisFilePrivilege = fileNodes[i].SelectNodes("privilege")[0].InnerText;
                            }
                            catch { }

                            if (String.IsNullOrEmpty(thisFilePrivilege))
                            {
                                thisFilePrivilege = inPrivilege;
                            }
                            if (String.IsNullOrEmpty(thisFilePrivilege))
                            {
                                thisFilePrivilege = "FF";
                            }
                            // Ownership decides which privilege character applies: the second
                            // character for files of other contributors, as in the check above,
                            // and the first character for the user's own files. Example: "01"
                            // skips the user's own files and keeps others'. A Substring failure is
                            // logged and the file proceeds.
                            if (itemContributor != userID)
                            {
                                if (inPrivilege.Substring(1, 1) == "0")
                                {
                                    //NON PROFILE Team Change Privilege, and this is NOT LOCAL USER's file, CANNOT download
                                    if (ShowAllLog) logger.debugLog("INFO", "downloadFolder_downloadFile continue inPrivilege:" + inPrivilege);
                                    continue;
                                }
                            }
                            else
                            {   //是当前用户自己的文件  僅估計可見性就行
                                if (inPrivilege.Substring(0, 1) == "0")
                                {
                                    if (ShowAllLog) logger.debugLog("INFO", "downloadFolder_downloadFile continue inPrivilege:" + inPrivilege);
                                    continue;
                                }
                            }
                        }
                        catch (Exception exc)
                        {
                            logger.debugLog("ERROR", "downloadFolder_downloadFile privilege Error:" + exc.Message + " IN " + downloadPath + "  FIle:" + rawfilename);
                        }

                        string itemid = "";
                        string m_FILE_ID = "";
                        string itemcreatedTime = "";
                        string itemrevision = "";
                        long itemsize = 0;

                        // All three times are compared as whole seconds. Each defaults to 0 when
                        // its source is missing or cannot be parsed, and a server time of 0 later
                        // forces a download in the mirrored-file branch.
                        long server_itemlstModifiedTime = 0;
                        long mirror_itemlstModifiedTime = 0;
                        long local_itemlstModifiedTime = 0;
                        try
                        {
                            itemcreatedTime = fileNodes.Item(i).SelectNodes("createdtime").Item(0).InnerText;
                        }
                        catch { }
                        try
                        {
                            downloadFilePath = downloadPath + "\\" + rawfilename;
                        }
                        catch { }
                        try
                        {
                            itemid = fileNodes.Item(i).SelectNodes("id").Item(0).InnerText;
                        }
                        catch { }
                        try
                        {
                            // An empty FILE_ID is how the code tells a server file never linked
                            // locally apart from one the mirror already knows.
                            m_FILE_ID = getMirrorValue("FILE_ID", downloadFilePath);
                        }
                        catch { }
                        try
                        {
                            // Convert.ToInt64 turns a null string into 0 but throws on an empty
                            // one. The catch leaves the value at 0, so an unknown mirror time
                            // reads as 0 either way.
                            mirror_itemlstModifiedTime = Convert.ToInt64(getMirrorValue("FILE_MODIFIEDTIME", downloadFilePath));
                        }
                        catch { }
                        try
                        {
                            // A missing or non-numeric size becomes 0, which can never exceed
                            // FileSizeLimit below.
                            itemsize = Convert.ToInt64(fileNodes.Item(i).SelectNodes("size").Item(0).InnerText);
                        }
                        catch
                        {
                            itemsize = 0;
                        }
                        try
                        {
                            server_itemlstModifiedTime = Convert.ToInt64(fileNodes.Item(i).SelectNodes("lastmodifiedtime").Item(0).InnerText);
                        }
                        catch
                        {
                            server_itemlstModifiedTime = 0;
                        }
                        local_itemlstModifiedTime = 0;
                        try
                        {
                            FileInfo downloadFile_fs = new System.IO.FileInfo(downloadFilePath);
                            // The local time is LastWriteTimeUtc minus unix_start_time, rounded to
                            // the nearest whole second, on the same scale as the server and mirror
                            // times. It is only compared in branches where File.Exists has already
                            // returned true.
                            local_itemlstModifiedTime = Convert.ToInt64((downloadFile_fs.LastWriteTimeUtc - unix_start_time).TotalSeconds);

                            int downloadFile_FileSize = Convert.ToInt32(downloadFile_fs.Length);

                        }
                        catch { }

                        // This check runs per file, after the values are gathered, so earlier
                        // files in the listing are already processed when it stops the method. No
                        // error count is involved in op_stop_by_user.
                        if (!getBackupEnable() || getDisableSync())
                        {
                            RetVal.status = download_F_status.op_stop_by_user;
                            return RetVal;
                        }

                        // An empty name would make downloadFilePath end in a backslash, so such
                        // nodes are skipped.
                        if (string.IsNullOrEmpty(rawfilename))
                        {
                            if (ShowAllLog) logger.debugLog("INFO", "downloadFolder_downloadFile continue sDisplay null");
                            continue;
                        }
                        // Names that ifContainInvalidChar rejects are skipped without an entry in
                        // the problem list.
                        if (ifContainInvalidChar(rawfilename))
                        {
                            logger.debugLog("INFO", "Contain invalid char, skip this download:" + rawfilename);
                            continue;
                        }
                        bool Download_this_file = true;
                        // A limit of 0 or less turns the size check off. Example: FileSizeLimit
                        // 1048576 and size 2000000 records the path with "-221:1048576" and skips
                        // the file. The extension test only runs when the size passes, so these
                        // two checks give a file at most one problem entry.
                        if (FileSizeLimit > 0 && itemsize > FileSizeLimit)
                        {
                            logger.debugLog("INFO", "downloadFolder_downloadFile download File pass(1), Server fileSize>" + FileSizeLimit + "   Path:" + downloadFilePath);
                            updateProblemFileList(downloadFilePath, "-221:" + FileSizeLimit, ProblemFilesType.sync_from_server);

                            if (ShowAllLog) logger.debugLog("INFO", "downloadFolder_downloadFile no 1");

                            Download_this_file = false;
                        }
                        else if (!IsFileExtCanSync(downloadFilePath, FileExtLimit))
                        {
                            logger.debugLog("INFO", "downloadFolder_downloadFile download File pass(1), file Ext Limit(" + FileExtLimit + "), Path:" + downloadFilePath);
                            updateProblemFileList(downloadFilePath, "-100", ProblemFilesType.sync_from_server);

                            if (ShowAllLog) logger.debugLog("INFO", "downloadFolder_downloadFile no 2");

                            Download_this_file = false;
                        }

                        if (ShowAllLog) logger.debugLog("INFO", "downloadFolder_downloadFile download it " + Download_this_file.ToString());
                        if (Download_this_file)
                        {
                            try
                            {
                                // A file that is absent locally and unknown to the mirror is
                                // downloaded once here, outside the verification loop, so no
                                // getentryinfo recheck follows. A failed or throwing download only
                                // adds to Count_FileError.
                                if (!File.Exists(downloadFilePath) && m_FILE_ID == "")
                                {
                                    logger.debugLog("INFO", "server has a new file, and local has no mirror info, download this file:" + downloadFilePath + ", fileid = " + itemid);
                                    downloadFile_Return dfReturn = new downloadFile_Return();
                                    dfReturn.download_OK = false;
                                    dfReturn.status = downloadFile_status.unknown_Err;
                                    try
                                    {
                                        // In this branch an inUserId equal to the current userID
                                        // is passed as an empty string. The other downloadFile
                                        // calls in this method pass any non-empty inUserId
                                        // unchanged.
                                        if (string.IsNullOrEmpty(inUserId) || inUserId == userID)
                                        {
                                            dfReturn = downloadFile(downloadFilePath, itemid, server_itemlstModifiedTime, false, stringID, itemrevision, itemsize, "", itemcreatedTime, "");
                                        }
                                        else
                                        {
                                            dfReturn = downloadFile(downloadFilePath, itemid, server_itemlstModifiedTime, false, stringID, itemrevision, itemsize, "", itemcreatedTime, inUserId);
                                        }
                                    }
                                    catch (Exception exc)
                                    {
                                        logger.debugLog("ERROR", "downloadFile error:" + exc.Message);
                                    }

                                    if (dfReturn.download_OK==false)
                                    {
                                        RetVal.Count_FileError ++;
                                    }
                                }
                                else
                                {
                                    // retriedDownload survives across passes of the loop, so the
                                    // recheck can cause at most one extra pass. Each pass reruns
                                    // the branch choice with the values read before the loop. Only
                                    // File.Exists is evaluated again, so a retry uses the
                                    // listing's original time and size.
                                    bool retriedDownload = false;
                                    string entryRequest = "";
                                    string entryResponse = "";
                                    while (true)
                                    {
                                        bool checkServerEntry = false;
                                        // When the file is missing locally, one of three things
                                        // happens. With no FILE_ID, only the server entry is
                                        // rechecked. With a FILE_ID and presentation "1", the file
                                        // is treated as deleted locally and removed on the server.
                                        // Any other presentation leaves both sides untouched.
                                        if (!File.Exists(downloadFilePath))
                                        {
                                            // A null FILE_ID fails the == "" test of the first
                                            // branch but counts as empty here.
                                            if (string.IsNullOrEmpty(m_FILE_ID))
                                            {
                                                checkServerEntry = true;
                                            }
                                            else if (getPresentation(downloadFilePath) == "1")
                                            {
                                                logger.debugLog("INFO", "server has a new file, local has no this file, but local has mirror info, delete server file:" + downloadFilePath + ", fileid = " + itemid);
                                                // When dropSyncFromServer is set, the whole listing
                                                // stops with op_stop_drop_Sync_From_Server before
                                                // anything is deleted on the server.
                                                if (dropSyncFromServer)
                                                {
                                                    RetVal.status = download_F_status.op_stop_drop_Sync_From_Server;
                                                    return RetVal;
                                                }
                                                // Mirror entries are erased only after
                                                // deleteFolderFile reports success. On failure they
                                                // stay as they were, and nothing is counted as a
                                                // file error.
                                                if (deleteFolderFile("FILE", itemid, false, inUserId))
                                                {
                                                    DeleteFitemChangeMirrorValue(true, downloadFilePath, "downloadFile: downloadFolder_downloadFile delete server file");
                                                }
                                            }
                                        }
                                        else if (!string.IsNullOrEmpty(m_FILE_ID))
                                        {
                                            downloadFile_Return download_retrun;
                                            // A server time of 0, which comes from a missing or
                                            // unparsable lastmodifiedtime, forces a download
                                            // whatever the local and mirror times are. No recheck
                                            // is set, so the loop ends after this pass.
                                            if (server_itemlstModifiedTime == 0)
                                            {
                                                logger.debugLog("INFO", "server time =0 downlaod:" + downloadFilePath + ", fileid = " + itemid);
                                                download_retrun = new downloadFile_Return();
                                                download_retrun.download_OK = false;
                                                download_retrun.status = downloadFile_status.unknown_Err;
                                                try
                                                {
                                                    if (string.IsNullOrEmpty(inUserId))
                                                    {
                                                        download_retrun = downloadFile(downloadFilePath, itemid, server_itemlstModifiedTime, false, stringID, itemrevision, itemsize, "", itemcreatedTime, "");
                                                    }
                                                    else
                                                    {
                                                        download_retrun = downloadFile(downloadFilePath, itemid, server_itemlstModifiedTime, false, stringID, itemrevision, itemsize, "", itemcreatedTime, inUserId);
                                                    }
                                                }
                                                catch (Exception exc)
                                                {
                                                    logger.debugLog("ERROR", "downloadFile error:" + exc.Message);
                                                }

                                                if (download_retrun.download_OK == false)
                                                {
                                                    RetVal.Count_FileError++;
                                                }

                                            }
                                            else if (local_itemlstModifiedTime == mirror_itemlstModifiedTime)
                                            {
                                                // A local time equal to the mirror time means the
                                                // file has not changed since the mirror recorded it.
                                                // Example: with mirror 1000 and local 1000, server
                                                // 1200 downloads and rechecks, server 900 clears
                                                // only the mirror time, and server 1000 does
                                                // nothing. A local time that differs from the mirror
                                                // time falls through with no action.
                                                if (mirror_itemlstModifiedTime < server_itemlstModifiedTime)
                                                {
                                                    logger.debugLog("INFO", "server has a new file, local has the file, server time > local time, download this file:" + downloadFilePath + ", fileid = " + itemid);
                                                    download_retrun = new downloadFile_Return();
                                                    download_retrun.download_OK = false;
                                                    download_retrun.status = downloadFile_status.unknown_Err;
                                                    try
                                                    {
                                                        if (string.IsNullOrEmpty(inUserId))
                                                        {
                                                            download_retrun = downloadFile(downloadFilePath, itemid, server_itemlstModifiedTime, false, stringID, itemrevision, itemsize, "", itemcreatedTime, "");
                                                        }
                                                        else
                                                        {
                                                            download_retrun = downloadFile(downloadFilePath, itemid, server_itemlstModifiedTime, false, stringID, itemrevision, itemsize, "", itemcreatedTime, inUserId);
                                                        }
                                                    }
                                                    catch (Exception exc)
                                                    {
                                                        logger.debugLog("ERROR", "downloadFile ERROR:" + exc.Message);
                                                    }

                                                    if (download_retrun.download_OK == false)
                                                    {
                                                        RetVal.Count_FileError++;
                                                    }
                                                    checkServerEntry = true;
                                                }
                                                else if (mirror_itemlstModifiedTime > server_itemlstModifiedTime)
                                                {
                                                    // When the mirror time is ahead of the server time,
                                                    // only FILE_MODIFIEDTIME is cleared; the local file
                                                    // is kept and nothing is downloaded.
                                                    ClearLocalMirrorInfoForWaitUpload(downloadFilePath);
                                                }
                                            }
                                        }
                                        else
                                        {
                                            // This branch covers a file present locally with no
                                            // FILE_ID. With create or write rights nothing is
                                            // transferred, and the three messages only log how the
                                            // local time compares with the server time. Without
                                            // those rights, the server copy is downloaded over the
                                            // local file and the entry is rechecked.
                                            if (thisFPrivilegeRight.CanCreate || thisFPrivilegeRight.CanWrite)
                                            {
                                                if (local_itemlstModifiedTime > server_itemlstModifiedTime)
                                                {
                                                    logger.debugLog("INFO", "server has file, but local has newer version, server file will be updated:" + downloadFilePath + ", fileid = " + itemid);
                                                }
                                                else if (local_itemlstModifiedTime == server_itemlstModifiedTime)
                                                {
                                                    logger.debugLog("INFO", "server has file, local has same time version, pass:" + downloadFilePath + ", fileid = " + itemid);
                                                }
                                                else
                                                {
                                                    logger.debugLog("INFO", "server has file, but server has newer version, server file will be updated:" + downloadFilePath + ", fileid = " + itemid);
                                                }
                                            }
                                            else
                                            {
                                                logger.debugLog("INFO", "local has new file, but server readonly, download this file:" + downloadFilePath + ", fileid = " + itemid);
                                                downloadFile_Return dfReturn = new downloadFile_Return();
                                                dfReturn.download_OK = false;
                                                dfReturn.status = downloadFile_status.unknown_Err;
                                                try
                                                {
                                                    if (string.IsNullOrEmpty(inUserId))
                                                    {
                                                        dfReturn = downloadFile(downloadFilePath, itemid, server_itemlstModifiedTime, false, stringID, itemrevision, itemsize, "", itemcreatedTime, "");
                                                    }
                                                    else
                                                    {
                                                        dfReturn = downloadFile(downloadFilePath, itemid, server_itemlstModifiedTime, false, stringID, itemrevision, itemsize, "", itemcreatedTime, inUserId);
                                                    }
                                                }
                                                catch (Exception exc)
                                                {
                                                    logger.debugLog("ERROR", "downloadFile ERROR:" + exc.Message);
                                                }

                                                if (dfReturn.download_OK == false)
                                                {
                                                    RetVal.Count_FileError += 1;
                                                }
                                                checkServerEntry = true;
                                            }
                                        }

                                        // verify that the server entry did not change while downloading
                                        if (!checkServerEntry || string.IsNullOrEmpty(itemid))
                                        {
                                            break;
                                        }
                                        // The request asks for the current server state of the
                                        // same entry as a file (isfolder 0), sending tokenString
                                        // and etagString. The userid is userID unless a different
                                        // non-empty inUserId was given.
                                        entryRequest = "";
                                        entryResponse = "";
                                        if (string.IsNullOrEmpty(inUserId) || inUserId == userID)
                                        {
                                            entryRequest = "<getentryinfo><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><entryid>" + itemid + "</entryid><isfolder>0</isfolder><userid>" + userID + "</userid></getentryinfo>";
                                        }
                                        else
                                        {
                                            entryRequest = "<getentryinfo><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><entryid>" + itemid + "</entryid><isfolder>0</isfolder><userid>" + inUserId + "</userid></getentryinfo>";
                                        }
                                        entryResponse = postData(SURL1.infoRelayURL + "/fsentry/getentryinfo/", entryRequest, false);
                                        // Any response without the literal text <status>0</status>
                                        // ends the loop after logging. The full response is only
                                        // logged when ShowAllLog is on.
                                        if (entryResponse.IndexOf("<status>0</status>") == -1)
                                        {
                                            if (ShowAllLog)
                                            {
                                                logger.debugLog("ERROR", "DownloadFolder download file Error getentryinfo! :" + entryResponse);
                                            }
                                            else
                                            {
                                                logger.debugLog("ERROR", "DownloadFolder download file Error getentryinfo!");
                                            }
                                            break;
                                        }
                                        bool retryDownload = false;
                                        try
                                        {
                                            XmlDocument entryDoc = new XmlDocument();
                                            // With XmlResolver set to null, LoadXml does not
                                            // resolve external entities or DTDs referenced by the
                                            // response.
                                            entryDoc.XmlResolver = null;
                                            entryDoc.LoadXml(entryResponse);
                                            XmlNodeList entryNodes = entryDoc.SelectNodes("getentryinfo");
                                            long server_filesize = 0;
                                            long server_modified_time = 0;
                                            // If the attribute element has empty text, size and
                                            // time stay 0. They then differ from any listing with
                                            // a non-zero time or size and trigger the single
                                            // retry. A missing element makes the chain throw; the
                                            // empty catch leaves retryDownload false and the loop
                                            // ends.
                                            if (entryNodes.Item(0).SelectNodes("attribute").Item(0).InnerText != "")
                                            {
                                                file_item = entryNodes.Item(0).SelectNodes("attribute");
                                                server_filesize = Convert.ToInt64(entryNodes.Item(0).SelectNodes("filesize").Item(0).InnerText);
                                                server_modified_time = Convert.ToInt64(file_item.Item(0).SelectNodes("x-timeforsynccheck").Item(0).InnerText);
                                            }
                                            // A changed x-timeforsynccheck or filesize shows that
                                            // the server entry changed after the listing was read.
                                            // Example: listing time 1200 and size 500 against
                                            // getentryinfo time 1250 and size 500 retries once.
                                            if (!(server_modified_time == server_itemlstModifiedTime && server_filesize == itemsize))
                                            {
                                                logger.debugLog("INFO", "server_modified_time or server_filesize Change, retry download!");
                                                // On a second mismatch, only this log line is
                                                // written and the loop ends.
                                                if (retriedDownload)
                                                {
                                                    logger.debugLog("INFO", "server_modified_time or server_filesize Change, retry download pass(just 1)!");
                                                }
                                                else
                                                {
                                                    retriedDownload = true;
                                                    retryDownload = true;
                                                }
                                            }
                                        }
                                        catch { }
                                        // No retry was requested for one of three reasons: the
                                        // entry matched, this was already the second pass, or
                                        // parsing failed.
                                        if (!retryDownload)
                                        {
                                            break;
                                        }
                                    }
                                }
                            }
                            catch (System.IO.PathTooLongException ex_sys)
                            {
                                // A path-length failure anywhere in the download branch is
                                // recorded with code -30 and counted as an error, and the loop
                                // moves on to the next file.
                                string tmp_downloadFilePath = downloadFilePath;
                                logger.debugLog("ERROR", ex_sys.Message);
                                logger.debugLog("ERROR", "DownloadFolder download file Error! PathTooLongException !" + tmp_downloadFilePath);
                                updateProblemFileList(tmp_downloadFilePath, "-30", ProblemFilesType.sync_from_server);
                                RetVal.Count_FileError += 1;
                            }
                            catch (Exception ex)
                            {
                                logger.debugLog("ERROR", "DownloadFolder Error message=" + ex.Message + "stack=" + ex.StackTrace);
                                // This log line names the file by decoding its display element
                                // with SimpleBase64.Decode, not by rawfilename.
                                logger.debugLog("ERROR", "DownloadFolder Error, files, file:" + downloadPath + "\\" + Obsaza.Utility.SimpleBase64.Decode(fileNodes.Item(i).SelectNodes("display").Item(0).InnerText));
                                RetVal.Count_FileError += 1;
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // Exceptions outside the per-file try, such as a node without rawfilename, abandon
                // the remaining files and return unknown_Err with the exception message.
                logger.debugLog("ERROR", "downloadFolder_downloadFile: Unexpected Error." + ex.Message);
                RetVal.ErrorMessage = ex.Message;
                RetVal.status = download_F_status.unknown_Err;
                return RetVal;
            }

            // Any counted file error keeps the result at unknown_Err. Filtered files leave it
            // alone, so a listing whose files were all filtered out still ends as download_ok.
            if (RetVal.Count_FileError > 0)
            {
                RetVal.status = (RetVal.status == download_F_status.unknown_Err) ? download_F_status.unknown_Err : download_F_status.unknown_Err;
                return RetVal;
            }
            else
            {
                RetVal.status = download_F_status.download_ok;
                return RetVal;
            }
        }

        // return string "0" = OK
        public string downloadFolder_downloadFolder(string downloadPath, string stringID, string inUserId, ref System.Xml.XmlNodeList folderNodes, string inPrivilege, long FileSizeLimit, string FileExtLimit)
        {
            // Processes one listing's folder nodes under downloadPath. It returns "0" when no
            // folder failed, or a string starting with DFo: a stop message when sync is disabled
            // or dropSyncFromServer applies, "DFo Error" when any folder failed, or "DFo ErrorF:"
            // plus the message for an exception outside the per-folder handling. Folders matched
            // by the selective-sync rules are skipped and named in one log line. Recursion goes
            // through downloadFolder, whose "0" is taken as success.
            PrivilegeRight thisFPrivilegeRight = new PrivilegeRight(true);
            // A failed folder sets this flag but does not stop the loop; it only changes the final
            // return to "DFo Error".
            bool hasDownloadError = false;

            try
            {
                // A null or empty folderNodes skips straight to the final return of "0".
                if (!(folderNodes == null) && folderNodes.Count > 0)
                {
                    string Log_bag = "downloadFolder_downloadFolder Pass UnSync Folder, folder:";
                    StringBuilder UnSyncLog = new StringBuilder(Log_bag);
                    for (int i = 0; i <= folderNodes.Count - 1; i++)
                    {
                        //folders 裏面有 contributor 標識文件所屬用戶
                        string folderContributor = userID;
                        try
                        {
                            if (folderNodes[i].SelectNodes("contributor").Count > 0)
                            {
                                folderContributor = folderNodes[i].SelectNodes("contributor")[0].InnerText;
                                if (string.IsNullOrEmpty(folderContributor))
                                {
                                    folderContributor = userID;
                                }
                                // Rights are only recomputed for a node with a contributor
                                // element. A node without one keeps the rights of the previous
                                // node, or the PrivilegeRight(true) value for the first node.
                                thisFPrivilegeRight = GetRightFromPrivilege(inPrivilege, folderContributor);
                            }
                        }
                        catch { }
                        // Without read rights the folder node is passed over silently, with no log
                        // line or problem entry.
                        if (thisFPrivilegeRight.CanRead)
                        {
                            string downloadFolderPath = "";
                            try
                            {
                                bool from_F_rawfolder = false;
                                string Folders_display = "";
                                //E+ 企業版 privilege為""時, display解析問題
                                if (folderNodes[i].SelectNodes("display").Count == 0)
                                {
                                    // A node without a display element falls back to rawfoldername
                                    // as plain text. When display is present, it is decoded with
                                    // SimpleBase64.Decode.
                                    from_F_rawfolder = true;
                                    Folders_display = folderNodes[i].SelectNodes("rawfoldername")[0].InnerText;
                                }
                                else
                                {
                                    Folders_display = Obsaza.Utility.SimpleBase64.Decode(folderNodes[i].SelectNodes("display")[0].InnerText);
                                }

                                string downloadFolderPrivilege = "";
                                if (from_F_rawfolder)
                                {
                                    try
                                    {
                                        downloadFolderPrivilege = folderNodes[i].SelectNodes("privilege")[0].InnerText;
                                    }
                                    catch { }

                                    if (String.IsNullOrEmpty(downloadFolderPrivilege))
                                    {
                                        downloadFolderPrivilege = inPrivilege;
                                    }
                                    if (String.IsNullOrEmpty(downloadFolderPrivilege))
                                    {
                                        downloadFolderPrivilege = "FF";
                                    }
                                }
                                // The ownership rule matches the file case: the second character
                                // of inPrivilege applies to folders of other contributors, and the
                                // first character to the user's own. A skip here drops the folder
                                // and its whole subtree. A Substring failure lands in the
                                // per-folder catch and counts as an error.
                                if (folderContributor != userID)
                                {
                                    if (inPrivilege.Substring(1, 1) == "0")
                                    {
                                        //NON PROFILE Team Change Privilege, and this is NOT LOCAL USER's file, CANNOT download
                                        continue;
                                    }
                                }
                                else
                                {   //是当前用户自己的文件  僅估計可見性就行
                                    if (inPrivilege.Substring(0, 1) == "0")
                                    {
                                        continue;
                                    }

                                }

                                // An empty name would make the folder path just downloadPath plus
                                // a backslash, so such nodes are ignored.
                                if (Folders_display.Length > 0)
                                {
                                    // Disabled sync stops the whole listing with a message other
                                    // than "0". Folders already handled keep their results.
                                    if (!getBackupEnable() || getDisableSync())
                                    {
                                        return "DFo Pass Sync Disable or BackupEnable false";
                                    }
                                    downloadFolderPath = downloadPath + "\\" + Folders_display;
                                    // A node without an id element throws here and is handled by
                                    // the per-folder catch as an error.
                                    string itemid = folderNodes.Item(i).SelectNodes("id").Item(0).InnerText;

                                    String mirrorFolderID = "";
                                    // An empty FOLDER_ID marks a folder the mirror has never
                                    // linked. Below, that decides between creating the folder and
                                    // treating its absence as a local deletion.
                                    mirrorFolderID = getMirrorValue("FOLDER_ID", downloadFolderPath);
                                    if (mirrorFolderID == null)
                                    {
                                        mirrorFolderID = "";
                                    }

                                    string cdisplayname = "";
                                    // cdisplayname is the last path segment. It is lowercased with
                                    // the current culture for the selective-sync lookups.
                                    cdisplayname = System.IO.Path.GetFileName(downloadFolderPath);

                                    bool isSpecialTeamRuleFolder = false;
                                    // Only one rule set applies per listing: SelectiveSyncRule
                                    // when stringID is the main sync folder, SelectiveTeamRule
                                    // when it is the team folder, and otherwise the special-folder
                                    // lists. A matching folder is not created, recursed into or
                                    // deleted; it is only named in UnSyncLog.
                                    if (stringID == mainSyncFolderID && SelectiveSyncRule.ContainsKey(cdisplayname.ToLower(CultureInfo.CurrentCulture)))
                                    {
                                        UnSyncLog.Append(cdisplayname); UnSyncLog.Append(",");
                                        isSpecialTeamRuleFolder = true;
                                    }
                                    else if (stringID == TeamFolderID && SelectiveTeamRule.ContainsKey(cdisplayname.ToLower(CultureInfo.CurrentCulture)))
                                    {
                                        UnSyncLog.Append("(Team)" + cdisplayname); UnSyncLog.Append(",");
                                        isSpecialTeamRuleFolder = true;
                                    }
                                    else
                                    {
                                        //Business or Admin
                                        for (int ii = 0; ii < specialFolderListCount; ii++)
                                        {
                                            // Each specialFolderUnSyncList entry is a
                                            // colon-delimited string matched as a substring.
                                            // Example: for the entry ":temp:logs:" and a folder
                                            // named "Logs", the search text is ":logs:", which is
                                            // found, so the folder is skipped. A folder named
                                            // "log" would not match, because of the surrounding
                                            // colons.
                                            if (stringID == specialFolderIDList[ii] && (specialFolderUnSyncList[ii].IndexOf(":" + cdisplayname.ToLower(CultureInfo.CurrentCulture) + ":") >= 0))
                                            {
                                                UnSyncLog.Append("(Business)" + cdisplayname); UnSyncLog.Append(",");
                                                isSpecialTeamRuleFolder = true;
                                                break;
                                            }
                                        }
                                    }
                                    
                                    if (!isSpecialTeamRuleFolder)
                                    {
                                        bool is_Ck_Rename_ok = false;
                                        string Ck_Rename_oldFolderPath = "";

                                        // Rename detection applies when the mirror links this path
                                        // to a folder ID but no directory exists there. The
                                        // siblings under downloadPath are then searched for one
                                        // whose mirror FOLDER_ID is the same under another name.
                                        // The path comparison ignores case, so a sibling that
                                        // differs only in case is not taken as the renamed folder.
                                        // If several siblings match, the last one listed wins.
                                        if (!String.IsNullOrEmpty(mirrorFolderID) && !Directory.Exists(downloadFolderPath))
                                        {
                                            try
                                            {
                                                // SystemIODirectoryGetDirectories returns an empty
                                                // array for a missing or unreadable downloadPath, so
                                                // the scan then finds nothing.
                                                string[] folders_local = SystemIODirectoryGetDirectories(downloadPath, "*");
                                                if (folders_local.Length > 0)
                                                {
                                                    foreach (string indexFoloerPath in folders_local)
                                                    {
                                                        try
                                                        {
                                                            string indexFoloer_FOLDER_ID = getMirrorValue("FOLDER_ID", indexFoloerPath);
                                                            if (indexFoloer_FOLDER_ID == mirrorFolderID && (downloadFolderPath.ToLower() != indexFoloerPath.ToLower()))
                                                            {
                                                                Ck_Rename_oldFolderPath = indexFoloerPath;
                                                                is_Ck_Rename_ok = true;
                                                            }
                                                        }
                                                        catch (Exception exc)
                                                        {
                                                            logger.debugLog("ERROR", "check rename FOLDER when download folder error1:" + exc.Message);
                                                        }
                                                    }
                                                }
                                            }
                                            catch(Exception exc)
                                            {
                                                logger.debugLog("ERROR", "check rename FOLDER when download folder error2:" + exc.Message);
                                            }
                                        }


                                        // This branch runs only when the scan found a match.
                                        // Exceptions from the move or the mirror writes set
                                        // hasDownloadError, and processing continues with the
                                        // checks below.
                                        if (is_Ck_Rename_ok)
                                        {
                                            try
                                            {
                                                // After the move the directory exists under the
                                                // server name, so the branch below recurses into it.
                                                // If the move throws, the directory is still missing
                                                // with a mirror ID, and that branch treats it as
                                                // deleted locally.
                                                Directory.Move(Ck_Rename_oldFolderPath, downloadFolderPath);

                                                string Rtn_Setmirror_1 = "";
                                                string Rtn_Setmirror_2 = "";

                                                string Rtn_Setmirror_3 = "";
                                                string Rtn_Setmirror_4 = "";


                                                // The new path takes the server itemid and an empty
                                                // presentation. The old path's FOLDER_ID and
                                                // presentation are cleared, so the old name no
                                                // longer matches this ID in later scans.
                                                Rtn_Setmirror_1 = setMirrorValue("FOLDER_ID", downloadFolderPath, itemid);
                                                Rtn_Setmirror_2 = setMirrorValue("PRESENTATION", downloadFolderPath, "");
                                                Rtn_Setmirror_3 = setMirrorValue("FOLDER_ID", Ck_Rename_oldFolderPath, "");
                                                Rtn_Setmirror_4 = setMirrorValue("PRESENTATION", Ck_Rename_oldFolderPath, "");
                                                if (!string.IsNullOrEmpty(Rtn_Setmirror_1) || !string.IsNullOrEmpty(Rtn_Setmirror_2) || !string.IsNullOrEmpty(Rtn_Setmirror_3) || !string.IsNullOrEmpty(Rtn_Setmirror_4))
                                                {
                                                    if ((Rtn_Setmirror_1 + Rtn_Setmirror_2 + Rtn_Setmirror_3 + Rtn_Setmirror_3).IndexOf("PathTooLongException") >= 0)
                                                    {

                                                        logger.debugLog("ERROR", "downloadFolder_downloadFolder: check rename FOLDER when download folder Error! PathTooLongException !" + downloadFolderPath);
                                                        // The old path, not the new one, is recorded with
                                                        // code -30, while the log line names the new path.
                                                        // This outcome does not set hasDownloadError.
                                                        updateProblemFileList(Ck_Rename_oldFolderPath, "-30", ProblemFilesType.sync_from_server);
                                                    }
                                                }
                                            }
                                            catch (PathTooLongException ex_sys)
                                            {
                                                logger.debugLog("ERROR", ex_sys.Message);
                                                logger.debugLog("ERROR", "downloadFolder_downloadFolder: check rename FOLDER when download folder Error! PathTooLongException !" + Ck_Rename_oldFolderPath);
                                                updateProblemFileList(Ck_Rename_oldFolderPath, "-30", ProblemFilesType.sync_from_server);
                                                hasDownloadError = true;
                                            }
                                            catch (Exception exc)
                                            {
                                                logger.debugLog("ERROR", "downloadFolder_downloadFolder: check rename FOLDER when download folder Error:" + Ck_Rename_oldFolderPath + " errmsg:" + exc.Message);
                                                hasDownloadError = true;
                                            }
                                        }

                                        // A new folder is absent locally and unknown to the
                                        // mirror. It is created, linked to itemid with
                                        // presentation "1", and then filled by recursing into
                                        // downloadFolder. The mirror writes come before the
                                        // recursion, so the folder is already linked while its
                                        // contents download.
                                        if (!Directory.Exists(downloadFolderPath) && string.IsNullOrEmpty(mirrorFolderID))
                                        {
                                            Directory.CreateDirectory(downloadFolderPath);

                                            if (cdisplayname == "NETWORK_ERROR")
                                            {
                                                logger.debugLog("ERROR", "getFolerAttr() in downloadFolder(): Network error.");
                                            }
                                            // Any name that contains the lowercase text "hidden"
                                            // gets the Hidden attribute; a name like "MyHidden"
                                            // does not match. The assignment replaces the
                                            // directory's other settable attributes with Hidden
                                            // alone.
                                            if (cdisplayname.IndexOf("hidden") != -1)
                                            {
                                                DirectoryInfo di = new DirectoryInfo(downloadFolderPath);
                                                di.Attributes = FileAttributes.Hidden;
                                            }

                                            string Rtn_Setmirror_1 = "";
                                            string Rtn_Setmirror_2 = "";

                                            Rtn_Setmirror_1 = setMirrorValue("FOLDER_ID", downloadFolderPath, itemid);
                                            Rtn_Setmirror_2 = setMirrorValue("PRESENTATION", downloadFolderPath, "1");

                                            string RtnDownloadFolder;
                                            if (string.IsNullOrEmpty(inUserId))
                                            {
                                                RtnDownloadFolder = downloadFolder(downloadFolderPath, itemid, "",inPrivilege, FileSizeLimit, FileExtLimit);
                                            }
                                            else
                                            {
                                                RtnDownloadFolder = downloadFolder(downloadFolderPath, itemid, inUserId, inPrivilege, FileSizeLimit, FileExtLimit);
                                            }

                                            // Any return other than "0" from downloadFolder only
                                            // marks this listing as failed. The detail is logged
                                            // only with ShowAllLog.
                                            if (RtnDownloadFolder != "0")
                                            {
                                                if (ShowAllLog) logger.debugLog("ERROR", "DownloadFolder download folder Error 1!folderFullPath:" + downloadFolderPath + " rtn:" + RtnDownloadFolder);
                                                hasDownloadError = true;
                                            }
                                            // Path-length failures of the two mirror writes are
                                            // checked only after the recursion. They record the
                                            // path but do not set hasDownloadError.
                                            if (!string.IsNullOrEmpty(Rtn_Setmirror_1) || !string.IsNullOrEmpty(Rtn_Setmirror_2))
                                            {
                                                if ((Rtn_Setmirror_1 + Rtn_Setmirror_2).IndexOf("PathTooLongException") >= 0)
                                                {

                                                    logger.debugLog("ERROR", "downloadFolder: setMirrorValue Error! PathTooLongException !" + downloadFolderPath);
                                                    updateProblemFileList(downloadFolderPath, "-30", ProblemFilesType.sync_from_server);
                                                }
                                            }
                                        }
                                        else
                                        {
                                            // A linked folder that is missing locally is treated
                                            // as deleted by the user. Unless dropSyncFromServer
                                            // stops the listing first, the server folder is
                                            // deleted and its mirror entries are erased. Unlike
                                            // the file case, no presentation check comes before
                                            // the deletion.
                                            if (!Directory.Exists(downloadFolderPath))
                                            {
                                                if (dropSyncFromServer)
                                                {
                                                    return "DFo Pass dropSyncFromServer";
                                                }
                                                if (deleteFolderFile("FOLDER", itemid, false, inUserId))
                                                {
                                                    DeleteFitemChangeMirrorValue(false, downloadFolderPath, "downloadFile: delete local folder");
                                                }
                                            }
                                            else
                                            {
                                                // An existing folder, linked or not, is synced by
                                                // recursion. Its own mirror entries are not
                                                // rewritten here.
                                                string RtnDownloadFolder;
                                                if (string.IsNullOrEmpty(inUserId))
                                                {
                                                    RtnDownloadFolder = downloadFolder(downloadFolderPath, itemid, "", inPrivilege, FileSizeLimit, FileExtLimit);
                                                }
                                                else
                                                {
                                                    RtnDownloadFolder = downloadFolder(downloadFolderPath, itemid, inUserId, inPrivilege, FileSizeLimit, FileExtLimit);
                                                }

                                                if (RtnDownloadFolder != "0")
                                                {
                                                    if (ShowAllLog) logger.debugLog("ERROR", "DownloadFolder download folder Error 2!folderFullPath:" + downloadFolderPath + "  rtn:" + RtnDownloadFolder);
                                                    hasDownloadError = true;
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                            catch (System.IO.PathTooLongException ex_sys)
                            {
                                // If the exception came before the path was built,
                                // downloadFolderPath is still empty, and that empty value is what
                                // gets recorded with code -30.
                                string tmp_downloadFolderPath = downloadFolderPath;
                                logger.debugLog("ERROR", ex_sys.Message);
                                logger.debugLog("ERROR", "downloadFolder: download folder Error! PathTooLongException !" + tmp_downloadFolderPath);
                                updateProblemFileList(tmp_downloadFolderPath, "-30", ProblemFilesType.sync_from_server);
                                hasDownloadError = true;
                            }
                            catch (Exception ex)
                            {
                                // The log names the folder by its decoded display element when
                                // present, else by rawfoldername, the same choice made above.
                                logger.debugLog("ERROR", "DownloadFolder Error, folders, folder:" + downloadPath + "\\" + (folderNodes.Item(i).SelectNodes("display").Count > 0 ? Obsaza.Utility.SimpleBase64.Decode(folderNodes.Item(i).SelectNodes("display").Item(0).InnerText) : folderNodes.Item(i).SelectNodes("rawfoldername").Item(0)?.InnerText) + " message=" + ex.Message + "stack=" + ex.StackTrace);
                                hasDownloadError = true;
                            }
                        }
                    }
                    // The unsynced-folder summary is logged only with ShowAllLog, and only when at
                    // least one name was appended after the prefix.
                    if (ShowAllLog)
                    {
                        if (UnSyncLog.ToString() != Log_bag)
                        {
                            logger.debugLog("INFO", UnSyncLog.ToString());
                        }
                    }
                    UnSyncLog = null;
                }
            }
            catch (Exception ex)
            {
                // Only exceptions outside the per-folder try reach here, and the remaining folders
                // are not processed.
                logger.debugLog("ERROR", "downloadFolder_downloadFolder: Unexpected Error." + ex.Message);
                return "DFo ErrorF:" + ex.Message;
            }
            if (hasDownloadError) return "DFo Error";
            return "0";
        }

        /// <summary>
        /// Returns the parent directory of pathP from Path.GetDirectoryName, or an empty string
        /// when that throws. For a root such as C:\, GetDirectoryName returns null, and that null
        /// is returned unchanged.
        /// </summary>
        private string SystemIODirectoryGetName(string pathP)
        {
            string folderResult = "";
            try
            {
                folderResult = System.IO.Path.GetDirectoryName(pathP);
            }
            catch { }
            return folderResult;
        }
        /// <summary>
        /// Lists the files that match fileT directly inside pathP, adding a trailing backslash when
        /// it is missing. A missing directory or any exception gives an empty array instead of an
        /// exception, so callers see the same result for an empty folder and a failure.
        /// </summary>
        private string[] SystemIODirectoryGetFiles(string pathP,string fileT)
        {
            string[] folderResult = new string[] { };
            try
            {
                if(Directory.Exists(pathP))
                {
                    if (!pathP.EndsWith("\\"))
                    {
                        folderResult = Directory.GetFiles(pathP + "\\", fileT);
                    }
                    else
                    {
                        folderResult = Directory.GetFiles(pathP, fileT);
                    }
                }
            }
            catch { }
            return folderResult;
        }
        /// <summary>
        /// Works like SystemIODirectoryGetFiles, but for subdirectories. The returned entries are
        /// full paths built on pathP, the form in which the rename scan above passes them to
        /// getMirrorValue.
        /// </summary>
        private string[] SystemIODirectoryGetDirectories(string pathP, string folderT)
        {
            string[] folderResult = new string[] { };
            try
            {
                if (Directory.Exists(pathP))
                {
                    if (!pathP.EndsWith("\\"))
                    {
                        folderResult = Directory.GetDirectories(pathP + "\\", folderT);
                    }
                    else
                    {
                        folderResult = Directory.GetDirectories(pathP, folderT);
                    }
                }
            }
            catch { }
            return folderResult;
        }
    }
}
