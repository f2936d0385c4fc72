/*
 * Brings server files and folders down to local disk. downloadFile fetches one file through the
 * web relay into a temp file that can be resumed, checks its size, and copies it to its real path.
 * It then writes mirror metadata and the server head version for that file. downloadFolder browses
 * a server folder, runs an upload-side step for the entries it lists, and then runs the file and
 * folder download steps. Shared fields such as tokenString, etagString, userID and
 * downloadFile_now are read and rewritten along the way, and each parsed reply's scrip value
 * replaces etagString. CheckPCFolder and PCFolderNotExist look up a backup folder on the server
 * and, when it is gone, reset registry state and exit the application.
 */
using System.IO;
using System;
using System.Xml;
using Microsoft.Win32;
using System.Media;
using log4net;
using Obsaza.Utility;
using System.Management;
using System.Runtime.InteropServices;
using System.Threading;
using System.Security.Cryptography;
using Microsoft.VisualBasic;
using System.Runtime.InteropServices.ComTypes;
namespace RalvoRio.Yostore
{
    partial class BulkProcess
    {
        /// <summary>
        /// Returns a result whose status names the outcome. download_OK is true only on the final
        /// return at the end; every earlier exit carries false, even after the transfer loop has
        /// succeeded.
        /// </summary>
        public downloadFile_Return downloadFile(string downloadPath, string stringID, Int64 modified_time, bool do_not_sync, string parentID, string machineName, long fileSize, string strAttr, string server_created_time, string inUserId)
        {
            downloadFile_Return returnValue = new downloadFile_Return();
            returnValue.download_OK = false;
            returnValue.status = downloadFile_status.unknown_Err;

            // Without a login token nothing is requested and the caller gets no_token.
            if (tokenString == "")
            {
                returnValue.status = downloadFile_status.no_token;
                return returnValue;
            }

            // An empty etag gets a fixed starting value before any request carries it in the scrip
            // element.
            if (etagString == "")
            {
                etagString = "system.new";
            }
            // Key for the recorded transfer of this path: server_created_time "1500" and fileSize
            // 2048 give "15002048". A changed size or creation time therefore starts a different
            // transfer.
            string serial_string = server_created_time + System.Convert.ToString(fileSize);
            // An empty result means no earlier transfer of this path and serial was recorded.
            string tempFileName = getDownloadTransID(downloadPath, serial_string);
            string ofstr = "";
            Int64 ofval = 0;
            string headVersion = "";
            string restr = "";
            // Marks the local presentation as "0" before downloading. A PathTooLongException in
            // the returned text records the path as a problem file and stops here; any other
            // failure text is only logged.
            restr = changePresentation(downloadPath, "0", false, true);
            if (restr.Length > 0)
            {
                if (restr.IndexOf("PathTooLongException") >= 0)
                {
                    logger.debugLog("ERROR", "changePresentation change local mirror info fail! PathTooLongException !");
                    updateProblemFileList(downloadPath, "-30", ProblemFilesType.sync_from_server);

                    returnValue.status = downloadFile_status.PathTooLong;
                    return returnValue;
                }
                else
                {
                    logger.debugLog("INFO", "changePresentation change local mirror info fail!");
                }
            }
            // Resume download file
            // Check tempfile
            // If tempfile not exist,new download
            // If tempfile lengh = 0, del tempfile, new download
            // If tempfile lengh > 0 , resume download from position of tempfile lengh
            if (tempFileName == "")
            {
                // A fresh GUID names the temp file under downloadTempPath and is stored, so an
                // interrupted download of the same path and serial can find it again.
                tempFileName = System.Guid.NewGuid().ToString();
                setDownloadTransID(downloadPath, serial_string, tempFileName);
            }
            else if (!System.IO.File.Exists(downloadTempPath + "\\" + tempFileName))
            {
                // The recorded temp file is gone, so the stale ID is cleared and replaced by a new
                // GUID, and the download starts from offset zero.
                setDownloadTransID(downloadPath, serial_string, "");
                tempFileName = System.Guid.NewGuid().ToString();
                setDownloadTransID(downloadPath, serial_string, tempFileName);
            }
            else
            {
                // An existing temp file is resumed. For example, 4096 bytes already on disk give
                // ofval 4096 and "&of=4096" appended to the request URL.
                System.IO.FileInfo temp_fi = new System.IO.FileInfo(downloadTempPath + "\\" + tempFileName);
                ofval = temp_fi.Length;
                ofstr = "&of=" + System.Convert.ToString(temp_fi.Length);
                temp_fi = null;
            }
            if (do_not_sync)
            {
                // Write Do not sync flag to file Mirror info.
                string restr2 = "";
                // A failed flag write is only logged; the download still proceeds.
                restr2 = setMirrorValue("FILE_NOTSYNC", downloadPath, "DO_NOT_SYNC_THIS_FILE");
                if (restr2.Length > 0)
                {
                    if (restr2.IndexOf("PathTooLongException") >= 0)
                    {
                        logger.debugLog("INFO", "change local mirror FILE_NOTSYNC fail! PathTooLongException !");
                    }
                    else
                    {
                        logger.debugLog("INFO", "change local mirror FILE_NOTSYNC fail!");
                    }
                }
            }
            XmlDocument xmlDoc = new XmlDocument();
            // With a null XmlResolver the parser does not fetch external resources while it loads
            // server replies.
            xmlDoc.XmlResolver = null;
            updateOnProcessingFileValue("OnProcessingDownloadFile", "FilePath", downloadPath);
            // Progress details for the main sync folder are published only when downloadPath
            // starts with mainSyncFolderPath, compared case-insensitively. ProcessedSize starts
            // empty.
            if (downloadPath.ToLower().StartsWith(mainSyncFolderPath.ToLower()))
            {
                updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "Direction", "DOWNLOAD");
                updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "FilePath", downloadPath);
                updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "ProcessedSize", "");
                updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "FileSize", fileSize.ToString());
            }
            try
            {
                int retry_count = 0;
                // Makes at most ErrMaxRetryCount + 1 attempts, for example 4 when the limit is 3.
                // Each failed or short attempt increments retry_count.
                while (!returnValue.download_OK && retry_count <= ErrMaxRetryCount)
                {
                    downloadFileFromWeb_Return tempValue;
                    tempValue = new downloadFileFromWeb_Return();
                    tempValue.receibeByte = 0;
                    tempValue.status = downloadFile_status.unknown_Err;
                    if (String.IsNullOrEmpty(inUserId))
                    {
                        // The relay URL carries the token, the file ID and the optional resume
                        // offset. The body is written to the temp file and ofval tells the call
                        // where it resumes.
                        tempValue = downloadFileFromWeb(SURL1.webRelayURL + "/webrelay/directdownload/" + tokenString + "/?fi=" + stringID + ofstr, downloadTempPath + "\\" + tempFileName, downloadPath, ofval);
                    }
                    else
                    {
                        tempValue = downloadFileFromWeb(SURL1.webRelayURL + "/webrelay/directdownload/" + tokenString + "/?fi=" + stringID + ofstr, downloadTempPath + "\\" + tempFileName, downloadPath, ofval);
                    }
                    if (tempValue.status == downloadFile_status.download_ok)
                    {
                        // A reported success still fails unless the received byte count equals
                        // fileSize. That case retries at once without sleeping and leaves
                        // size_not_match as the status.
                        if (fileSize == tempValue.receibeByte)
                        {
                            returnValue.download_OK = true;
                            returnValue.status = downloadFile_status.download_ok;
                        }
                        else
                        {
                            returnValue.download_OK = false;
                            returnValue.status = downloadFile_status.size_not_match;
                            retry_count++;
                        }
                    }
                    else
                    {
                        retry_count++;
                        // After any failed transfer, disabled backup or disabled sync clears the
                        // in-progress info and ends with op_stop_by_user instead of retrying.
                        if (!getBackupEnable() || getDisableSync())
                        {
                            ClearMySyncFolderNowDownLoadFIleInfo(downloadPath);
                            returnValue.status = downloadFile_status.op_stop_by_user;
                            return returnValue;
                        }
                        else if (tempValue.status == downloadFile_status.wr_error)
                        {
                            // A relay error is final. wr_err codes 1900, 550, 551 and 246 each map
                            // to their own deny status and any other code to plain wr_error, and
                            // the method returns without another attempt.
                            retry_count = ErrMaxRetryCount + 1;
                            ClearMySyncFolderNowDownLoadFIleInfo(downloadPath);
                            if (tempValue.wr_err == "1900")
                            {
                                returnValue.status = downloadFile_status.wr_error_package_download_deny;
                            }
                            else if (tempValue.wr_err == "550")
                            {
                                returnValue.status = downloadFile_status.wr_error_virus_download_deny;
                            }
                            else if (tempValue.wr_err == "551")
                            {
                                returnValue.status = downloadFile_status.wr_error_privacy_download_deny;
                            }
                            else if (tempValue.wr_err == "246")
                            {
                                returnValue.status = downloadFile_status.wr_error_privacy_concerned_download_deny;
                            }
                            else
                            {
                                returnValue.status = downloadFile_status.wr_error;
                            }
                            logger.debugLog("ERROR", "downloadFile fail ,WR ERROR:" + tempValue.wr_err);
                            return returnValue;
                        }
                        else
                        {
                            // Other failures keep the transfer's status and wait ErrRetrySleepSec
                            // seconds before the next attempt.
                            returnValue.download_OK = false;
                            returnValue.status = tempValue.status;
                            System.Threading.Thread.Sleep(ErrRetrySleepSec * 1000);
                        }
                    }
                    if (!returnValue.download_OK)
                    {
                        logger.debugLog("INFO", "downloadFile EC:" + retry_count + ",downloadFileFromWeb R:" + tempValue.receibeByte);
                    }
                }
                retry_count = 0;
                // In-progress info is cleared whatever the outcome. A failed loop returns the last
                // status it set, such as size_not_match or the last transfer error.
                ClearMySyncFolderNowDownLoadFIleInfo(downloadPath);
                if (!returnValue.download_OK)
                {
                    logger.debugLog("INFO", "downloadFile EC:20 ,Clear Dinfo and return");
                    ClearMySyncFolderNowDownLoadFIleInfo(downloadPath);
                    return returnValue;
                }

                System.IO.FileInfo tempfileInfo = new System.IO.FileInfo(downloadTempPath + "\\" + tempFileName);
                Int64 setModifyTime = 0;
                // Server time counts whole seconds after unix_start_time, and one second is
                // 10,000,000 ticks. So modified_time 60 yields unix_start_time plus 600,000,000
                // ticks.
                setModifyTime = modified_time * 10000000 + unix_start_time.Ticks;
                DateTime modifyTime = new DateTime(setModifyTime);
                // A zero modified_time leaves the temp file's own times. Otherwise its creation,
                // access and write times are all set to the server value before the copy.
                if (modified_time != 0)
                {
                    tempfileInfo.CreationTimeUtc = modifyTime;
                    tempfileInfo.LastAccessTimeUtc = modifyTime;
                    tempfileInfo.LastWriteTimeUtc = modifyTime;
                }
                tempfileInfo = null;
                logger.debugLog("INFO", "download temp file ok!:" + downloadPath);
                // Write down last modify file log
                if (downloadPath.ToLower().StartsWith(mainSyncFolderPath.ToLower()))
                {
                    // Only the first matching root, checked in this order, gets an entry formatted
                    // as name|local time|machineName|encoded path. Only the main sync folder also
                    // increments scanMainSyncDownloadFileCount.
                    updateRecentSyncFileList(System.IO.Path.GetFileName(downloadPath) + "|" + DateTime.Now + "|" + machineName + "|" + SimpleBase64.Encode(downloadPath));
                    scanMainSyncDownloadFileCount++;
                }
                else if (downloadPath.ToLower().StartsWith(mainLocalCollaborationPath().ToLower()))
                {
                    updateRecentCollaborationFileList(System.IO.Path.GetFileName(downloadPath) + "|" + DateTime.Now + "|" + machineName + "|" + SimpleBase64.Encode(downloadPath));
                }
                else if (downloadPath.ToLower().StartsWith(mainLocalTeamFolderPath().ToLower()))
                {
                    updateRecentTeamFileList(System.IO.Path.GetFileName(downloadPath) + "|" + DateTime.Now + "|" + machineName + "|" + SimpleBase64.Encode(downloadPath));
                }
                else if (downloadPath.ToLower().StartsWith(mainLocalBusinessFolderPath().ToLower()))
                {
                    updateRecentBusinessFileList(System.IO.Path.GetFileName(downloadPath) + "|" + DateTime.Now + "|" + machineName + "|" + SimpleBase64.Encode(downloadPath));
                }

                // Move file to real path
                try
                {
                    // The temp file must be exactly fileSize bytes before it replaces the real
                    // file; a mismatch returns tempsize_not_match and keeps the temp file. If the
                    // check itself throws, the error is ignored and the copy is attempted anyway.
                    if (System.IO.File.Exists(downloadTempPath + "\\" + tempFileName))
                    {
                        if (new System.IO.FileInfo(downloadTempPath + "\\" + tempFileName).Length != fileSize)
                        {
                            logger.debugLog("ERROR", "download temp file size error:" + downloadPath);
                            returnValue.status = downloadFile_status.tempsize_not_match;
                            returnValue.download_OK = false;
                            return returnValue;
                        }
                    }
                }
                catch
                {
                }
                string pOut = ""; 
                // downloadFile_now names the file being written to its real path. It is reset to
                // empty on the PathTooLong exit, at the end and in the outer catch.
                downloadFile_now = downloadPath;
                try
                {
                    try
                    {
                        // Missing parent folders are created first. A failure here is only logged,
                        // and File.Copy then raises the error that decides the outcome.
                        pOut = System.IO.Directory.GetParent(downloadPath).FullName;
                        System.IO.Directory.CreateDirectory(pOut);
                    }
                    catch (Exception eP)
                    {
                        logger.debugLog("ERROR", "copy temp file to path create Parent error fail!:" + downloadPath + eP.Message);
                    }
                    // Overwrites any existing local file. The temp file stays in place until the
                    // copy has succeeded.
                    System.IO.File.Copy(downloadTempPath + "\\" + tempFileName, downloadPath, true);
                }
                catch (PathTooLongException ePT)
                {
                    logger.debugLog("ERROR", "copy temp file to path fail parent folder:" + System.IO.Directory.Exists(pOut).ToString() + " " + pOut);
                    logger.debugLog("ERROR", "copy temp file to path fail!:" + downloadPath + ePT.Message);
                    // A path that is too long is recorded as a problem file, its temp file is
                    // deleted and PathTooLong is returned.
                    updateProblemFileList(downloadPath, "-30", ProblemFilesType.sync_from_server);
                    try
                    {
                        System.IO.File.Delete(downloadTempPath + "\\" + tempFileName);
                    }
                    catch
                    {
                    }
                    downloadFile_now = "";
                    returnValue.status = downloadFile_status.PathTooLong;
                    returnValue.download_OK = false;
                    return returnValue;

                }
                catch (Exception eC)
                {
                    // Any other copy error returns CopyTempFileToPathFail, and the temp file and
                    // its recorded transfer ID are left in place.
                    logger.debugLog("INFO", "copy temp file to path fail!:" + downloadPath + eC.Message);
                    returnValue.status = downloadFile_status.CopyTempFileToPathFail;
                    returnValue.download_OK = false;
                    return returnValue;
                }
                logger.debugLog("INFO", "copy temp file to path ok!:" + downloadPath);
                // Delete Temp file
                try
                {
                    // The temp file is removed once copied, and a failed delete is ignored.
                    System.IO.File.Delete(downloadTempPath + "\\" + tempFileName);
                }
                catch
                {
                }
                // Change File Attr
                try
                {
                    // Attributes come from substrings of strAttr. A failure is only logged and the
                    // download still counts as done.
                    if (strAttr.IndexOf("hidden") != -1)
                    {
                        System.IO.File.SetAttributes(downloadPath, System.IO.FileAttributes.Hidden);
                    }
                    if (strAttr.IndexOf("readonly") != -1)
                    {
                        System.IO.File.SetAttributes(downloadPath, System.IO.FileAttributes.ReadOnly);
                    }
                }
                catch (Exception e)
                {
                    logger.debugLog("ERROR", "SetAttributes Error:" + e.Message);
                }
                if (strAttr == "NETWORK_ERROR")
                {
                    logger.debugLog("ERROR", "getFileAttr() in downloadFile(): Network Error.");
                }
                // Write File Mirror Info
                string re1 = "", re2 = "", re3 = "", re4 = "", re5 = "", re6 = "";
                // The code treats an empty return from setMirrorValue as success. Results re1 to
                // re6 are judged together after the head version step.
                re1 = setMirrorValue("FILE_ID", downloadPath, stringID);
                re2 = setMirrorValue("FILE_DEVICE", downloadPath, machineName);
                re3 = setMirrorValue("FILE_LASTPROCESSINGTIME", downloadPath, System.Convert.ToString(System.DateTime.Now));
                if (modified_time != 0)
                {
                    re4 = setMirrorValue("FILE_MODIFIEDTIME", downloadPath, System.Convert.ToString(modified_time));
                }
                else
                {
                    System.IO.FileInfo fi = new System.IO.FileInfo(downloadPath);
                    // Without a server time, the stored value is the copied file's last write time
                    // in seconds after unix_start_time, rounded by Convert.ToUInt64.
                    re5 = setMirrorValue("FILE_MODIFIEDTIME", downloadPath, System.Convert.ToString(System.Convert.ToUInt64((fi.LastWriteTimeUtc - unix_start_time).TotalSeconds)));
                    fi = null;
                }
                // Set PRESENTATION of Icon
                logger.debugLog("INFO", "prepare to change presentation");
                string XMLString = "";
                string BackXML = "";
                int tempintA = 0;
                try
                {
                    // Asks the info relay for the entry up to three times and stops as soon as
                    // headversion is read. An empty stringID ends the loop at once with no
                    // request.
                    while (headVersion == "" && tempintA < 3)
                    {
                        if (String.IsNullOrEmpty(stringID))
                        {
                            headVersion = "";
                            tempintA = 3;
                        }
                        else
                        {
                            tempintA++;
                            // The request names the signed-in userID unless inUserId names a
                            // different user.
                            if (String.IsNullOrEmpty(inUserId) || userID == inUserId)
                            {
                                XMLString = "<getentryinfo><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><entryid>" + stringID + "</entryid><isfolder>0</isfolder><userid>" + userID + "</userid></getentryinfo>";
                            }
                            else
                            {
                                XMLString = "<getentryinfo><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><entryid>" + stringID + "</entryid><isfolder>0</isfolder><userid>" + inUserId + "</userid></getentryinfo>";
                            }
                            BackXML = postData(SURL1.infoRelayURL + "/fsentry/getentryinfo/", XMLString, false);
                            try
                            {
                                // Only a reply containing status 0 is parsed, and its scrip
                                // replaces etagString. Status 245 and other replies are logged,
                                // and the loop tries again while attempts remain.
                                if (BackXML.IndexOf("<status>0</status>") != -1)
                                {
                                    xmlDoc.LoadXml(BackXML);
                                    // The reply is read as a getentryinfo root with headversion
                                    // and scrip children. A missing element throws and is caught
                                    // below, which counts as a failed attempt.
                                    XmlNodeList nodeXSetting = xmlDoc.SelectNodes("getentryinfo");
                                    headVersion = nodeXSetting.Item(0).SelectNodes("headversion").Item(0).InnerText;
                                    etagString = nodeXSetting.Item(0).SelectNodes("scrip").Item(0).InnerText;
                                }
                                else if (BackXML.IndexOf("<status>245</status>") != -1)
                                {
                                    logger.debugLog("ERROR", "downloadFile: getentryinfo for headversion err. No right to read");
                                }
                                else
                                {
                                    logger.debugLog("ERROR", "downloadFile: getentryinfo for headversion err." + BackXML);
                                }
                            }
                            catch (Exception e)
                            {
                                logger.debugLog("ERROR", "downloadFile: getentryinfo for headversion err." + e.Message);
                            }
                        }
                    }
                    // Presentation switches to "1" only when a head version was stored; otherwise
                    // it stays at the "0" set before the download.
                    if (headVersion != "")
                    {
                        re6 = setMirrorValue("FILE_HEADVERSION", downloadPath, headVersion);
                        changePresentation(downloadPath, "1", false, true);
                    }
                }
                catch (Exception e)
                {
                    logger.debugLog("INFO", "change local mirror info FILE_HEADVERSION fail! " + e.Message);
                }
                if (re1 == "" && re2 == "" && re3 == "" && re4 == "" && re5 == "" && re6 == "")
                {
                    logger.debugLog("INFO", "change local mirror info ok!");
                    // When every mirror write succeeded, the transfer ID is cleared so no later
                    // call resumes this file. The path is then recorded with modified_time joined
                    // by "@#$", as in "C:\a.txt@#$60".
                    setDownloadTransID(downloadPath, serial_string, "");
                    setLastDownloadFile(downloadPath + "@#$" + System.Convert.ToString(modified_time));
                }
                else if (re1.IndexOf("PathTooLongException") + re2.IndexOf("PathTooLongException") + re3.IndexOf("PathTooLongException") + re4.IndexOf("PathTooLongException") + re5.IndexOf("PathTooLongException") >= 0)
                {
                    logger.debugLog("INFO", "change local mirror info fail! PathTooLongException !");
                    updateProblemFileList(downloadPath, "-30", ProblemFilesType.sync_from_server);
                }
                else
                {
                    logger.debugLog("INFO", "change local mirror info fail!");
                }
                // Mirror and head version failures above are only logged; from here the method
                // always reports download_ok.
                downloadFile_now = "";
                // 成功下載檔案後，寫入 OP Log
                logger.addHistory("download:" + downloadPath, "OK", false);

                returnValue.status = downloadFile_status.download_ok;
                returnValue.download_OK = true;
                return returnValue;
            }
            catch (Exception e)
            {
                logger.debugLog("ERROR", "downloadFile: Unexpected Error." + e.Message);
                // Any unexpected error sets dropTriggerProcess and returns unknown_Err with
                // download_OK false.
                dropTriggerProcess = true;
                downloadFile_now = "";
                returnValue.status = downloadFile_status.unknown_Err;
                returnValue.download_OK = false;
                return returnValue;
            }
        }
        /// <summary>
        /// Searches under parent -3 for a system.folder whose name is BackupFolderName encoded with
        /// SimpleBase64, and on a match stores its id in PCFolderID. It returns false only when a
        /// status-0 reply parses and its type is not system.folder; every error, auth status or
        /// unparsable reply returns true.
        /// </summary>
        private bool CheckPCFolder()
        {
            logger.debugLog("INFO", "CheckPCFolder(). PCFolderID = " + PCFolderID + " BackupFolderName = " + BackupFolderName);
            string XMLString;
            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.XmlResolver = null;
            // 先檢查PCFolder是否存在
            XMLString = "<propfind><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><userid>" + userID + "</userid><parent>-3</parent><find>"
                + SimpleBase64.Encode(BackupFolderName) + "</find><type>system.folder</type></propfind>";
            string BackXML = postData(SURL1.infoRelayURL + "/find/propfind/", XMLString, true);
            // Status checks match the exact element text, so "<status>2</status>" does not match a
            // reply carrying status 20 or 22.
            if (BackXML.IndexOf("<status>2</status>") != -1)
            {
                // Status 2 calls CallApiStatus2OP and clears the stored token with setToken("").
                CallApiStatus2OP();
                logger.debugLog("ERROR", "getCurrentFolderID: Invalid username / password.");
                setToken("");
                xmlDoc = null;
                return true;
            }
            else if (BackXML.IndexOf("<status>20</status>") != -1)
            {
                logger.debugLog("ERROR", "getCurrentFolderID: status 20");
                // Status 20 and status 22 each pass their code to CallApiStatusNeedResetPwd.
                CallApiStatusNeedResetPwd("20");
                return true;
            }
            else if (BackXML.IndexOf("<status>22</status>") != -1)
            {
                logger.debugLog("ERROR", "getCurrentFolderID: status 22");
                CallApiStatusNeedResetPwd("22");
                return true;
            }
            else if (BackXML.IndexOf("<status>999</status>") != -1)
            {
                logger.debugLog("ERROR", "Unknow status on network. Will be handled again in next loop.");
                xmlDoc = null;
                return true;
            }
            else if (BackXML.IndexOf("<status>0</status>") == -1)
            {
                logger.debugLog("ERROR", "getCurrentFolderID: Unexcepted result.");
                xmlDoc = null;
                return true;
            }

            XmlNodeList nodes;
            string retType;
            try
            {
                // Parsing reads the propfind scrip and type nodes, and a missing node lands in the
                // catch and returns true. A successful parse refreshes etagString before the type
                // is checked.
                xmlDoc.LoadXml(BackXML);
                nodes = xmlDoc.SelectNodes("propfind");
                etagString = nodes.Item(0).SelectNodes("scrip").Item(0).InnerText;
                retType = nodes.Item(0).SelectNodes("type").Item(0).InnerText;
                string temptimeA = System.Convert.ToString(System.Convert.ToUInt64((DateTime.UtcNow - unix_start_time).TotalSeconds));
            }
            catch
            {
                logger.debugLog("ERROR", "getCurrentFolderID: Invalid XML.");
                xmlDoc = null;
                return true;
            }

            if (retType == "system.folder")
            {
                PCFolderID = nodes.Item(0).SelectNodes("id").Item(0).InnerText;
                return true;
            }
            else
            {
                return false;
            }
        }
        /// <summary>
        /// PCFolderID "-10000" shows the reset has already run, and this method sets that value
        /// itself below. So a second call only logs and returns.
        /// </summary>
        private void PCFolderNotExist()
        {
            if (PCFolderID == "-10000")
            {
                logger.debugLog("INFO", "PCFolder not initialized.");
                return;
            }
            // 設定Reg值
            try
            {
                // Sets PC218 and removes the sync subkey and the Stat tree. DeleteSubKey fails
                // when the key is missing or has child keys, and each removal failure is only
                // logged.
                RegistryKey HKCU = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath(@"Software\ECAREME\OmniStore\YoStore\"), RegistryKeyPermissionCheck.ReadWriteSubTree);
                HKCU.SetValue("PC218", "1");
                try
                {
                    HKCU.DeleteSubKey("sync");
                }
                catch
                {
                    logger.debugLog("ERROR", "Delete Subkey Failed.");
                }
                try
                {
                    HKCU.DeleteSubKeyTree("Stat");
                }
                catch
                {
                    logger.debugLog("ERROR", "Delete SubKeyTree Failed.");
                }
                HKCU.Close();
                HKCU = null;

                // Writes NOT_EXIST and DBNeedReload "0" under this userID's BackupSetting key,
                // then updates the in-memory PCFolderID and lasterror.
                HKCU = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath(@"Software\OBSAZA\OmniStore\YoStore\" + userID + @"\BackupSetting"));
                HKCU.SetValue("PCFolderID", "NOT_EXIST");
                HKCU.SetValue("DBNeedReload", "0");
                PCFolderID = "-10000";
                lasterror = "NOT_EXIST";
                HKCU.Close();
                HKCU = null;
            }
            catch
            {
                logger.debugLog("ERROR", "Unexpetced registry error. 218 returned from server.");
            }

            logger.debugLog("ERROR", "PCFolderNotExist End App");

            // The application exits even when the registry updates above failed.
            System.Windows.Forms.Application.Exit();
        }

        /// <summary>
        /// Starts from PrivilegeRight(true) and removes rights only for another user's entry. The
        /// first hex digit drives CanCreate, CanRead, CanWrite and CanDelete from its high bit
        /// down, and the second digit drives the matching T rights. A string shorter than two
        /// characters, or an inUserId equal to userID ignoring case, keeps the starting rights.
        /// </summary>
        private PrivilegeRight GetRightFromPrivilege(string inPrivilege, string inUserId)
        {
            PrivilegeRight returnRight = new PrivilegeRight(true);
            if (inPrivilege.Length > 1)
            {
                try
                {
                    if (inUserId.ToLower() != userID.ToLower())
                    {
                        // Example "9F": '9' is 1001, so CanRead and CanWrite become false, and 'F'
                        // is 1111, which leaves all T rights. Digits are padded to four bits, so
                        // '3' becomes 0011.
                        string tempPrivilege1 = System.Convert.ToString(System.Convert.ToInt64(inPrivilege.Substring(0, 1).ToUpper(), 16), 2);
                        while (tempPrivilege1.Length < 4)
                        {
                            tempPrivilege1 = "0" + tempPrivilege1;
                        }
                        if (tempPrivilege1.Substring(0, 1) == "0")
                        {
                            returnRight.CanCreate = false;
                        }
                        if (tempPrivilege1.Substring(1, 1) == "0")
                        {
                            returnRight.CanRead = false;
                        }
                        if (tempPrivilege1.Substring(2, 1) == "0")
                        {
                            returnRight.CanWrite = false;
                        }
                        if (tempPrivilege1.Substring(3, 1) == "0")
                        {
                            returnRight.CanDelete = false;
                        }
                        string tempPrivilege2 = System.Convert.ToString(System.Convert.ToInt64(inPrivilege.Substring(1, 1).ToUpper(), 16), 2);
                        while (tempPrivilege2.Length < 4)
                        {
                            tempPrivilege2 = "0" + tempPrivilege2;
                        }
                        if (tempPrivilege2.Substring(0, 1) == "0")
                        {
                            returnRight.CanCreateT = false;
                        }
                        if (tempPrivilege2.Substring(1, 1) == "0")
                        {
                            returnRight.CanReadT = false;
                        }
                        if (tempPrivilege2.Substring(2, 1) == "0")
                        {
                            returnRight.CanWriteT = false;
                        }
                        if (tempPrivilege2.Substring(3, 1) == "0")
                        {
                            returnRight.CanDeleteT = false;
                        }

                    }
                }
                catch (Exception e)
                {
                    // A non-hex digit or a null inUserId throws. The error is logged, and any
                    // rights already cleared before it stay cleared.
                    logger.debugLog("INFO", "GetRightFromPrivilege error in inPrivilege:" + inPrivilege + " Err:" + e.Message);
                }
            }
            return returnRight;
        }

        /// <summary>
        /// Returns "0" on success and a short reason string otherwise. An empty string means
        /// nothing was done because dropSyncFromServer is set or no token exists.
        /// </summary>
        public string downloadFolder(string downloadPath, string stringID, string inUserId, string inPrivilege, Int64 FileSizeLimit, string FileExtLimit, bool FromSpecialFolder)
        {
            // 總流程
            // (step1) 先取 dir list
            // (step2) 如果有檔就搬動
            // (step3) 如果有目錄就搬動
            PrivilegeRight CUR = GetRightFromPrivilege(inPrivilege, inUserId);
            // Rights are worked out before the early exits and decide below whether the upload
            // step runs.
            if (dropSyncFromServer)
            {
                if (ShowAllLog)
                {
                    logger.debugLog("INFO", "downloadFolder dropSyncFromServer");
                }
                return "";
            }
            if (tokenString == "")
            {
                if (ShowAllLog)
                {
                    logger.debugLog("INFO", "downloadFolder tokenString null");
                }
                return "";
            }
            if (ShowAllLog)
            {
                logger.debugLog("INFO", "downloadFolder start!");
            }
            if (etagString == "")
            {
                etagString = "system.new";
            }

            string XMLString;
            XmlDocument xmlDoc = new XmlDocument();
            xmlDoc.XmlResolver = null;
            XmlNodeList addNodes, fileNodes, folderNodes;
            string BackXML = "";
            try
            {
                // (step1)
                // 先取 dir 底下的檔單及目錄單
                if (getDisableSync())
                {
                    return "DisableSync = 1";
                }
                // FromSpecialFolder adds showprivilege to the browse request, and a non-empty
                // inUserId replaces userID in it.
                if (FromSpecialFolder)
                {
                    if (String.IsNullOrEmpty(inUserId))
                    {
                        XMLString = "<browse><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><userid>" + userID + "</userid>" +
                            "<folderid>" + stringID + "</folderid><language>" + userLanguage + "</language><showprivilege>1</showprivilege></browse>";
                    }
                    else
                    {
                        XMLString = "<browse><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><userid>" + inUserId + "</userid>" +
                            "<folderid>" + stringID + "</folderid><language>" + userLanguage + "</language><showprivilege>1</showprivilege></browse>";
                    }
                }
                else
                {
                    if (String.IsNullOrEmpty(inUserId))
                    {
                        XMLString = "<browse><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><userid>" + userID + "</userid>" +
                            "<folderid>" + stringID + "</folderid><language>" + userLanguage + "</language></browse>";
                    }
                    else
                    {
                        XMLString = "<browse><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><userid>" + inUserId + "</userid>" +
                            "<folderid>" + stringID + "</folderid><language>" + userLanguage + "</language></browse>";
                    }
                }
                OBPD.API_Limit.API_CheckAndWait("/inforelay/browsefolder/");
                BackXML = postData(SURL1.infoRelayURL + "/inforelay/browsefolder/", XMLString, false);
                // A reply without status 0 gets one identical retry. Status 245 in either reply
                // first passes downloadPath and strNotExist to ChangeNotExistCollaboration.
                if (BackXML.IndexOf("<status>0</status>") == -1)
                {
                    if (BackXML.IndexOf("<status>245</status>") >= 0)
                    {
                        ChangeNotExistCollaboration(downloadPath, strNotExist);
                    }
                    try
                    {
                        if (FromSpecialFolder)
                        {
                            if (String.IsNullOrEmpty(inUserId))
                            {
                                XMLString = "<browse><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><userid>" + userID + "</userid>" +
                                    "<folderid>" + stringID + "</folderid><language>" + userLanguage + "</language><showprivilege>1</showprivilege></browse>";
                            }
                            else
                            {
                                XMLString = "<browse><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><userid>" + inUserId + "</userid>" +
                                    "<folderid>" + stringID + "</folderid><language>" + userLanguage + "</language><showprivilege>1</showprivilege></browse>";
                            }
                        }
                        else
                        {
                            if (String.IsNullOrEmpty(inUserId))
                            {
                                XMLString = "<browse><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><userid>" + userID + "</userid>" +
                                    "<folderid>" + stringID + "</folderid><language>" + userLanguage + "</language></browse>";
                            }
                            else
                            {
                                XMLString = "<browse><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><userid>" + inUserId + "</userid>" +
                                    "<folderid>" + stringID + "</folderid><language>" + userLanguage + "</language></browse>";
                            }
                        }
                        OBPD.API_Limit.API_CheckAndWait("/inforelay/browsefolder/");
                        BackXML = postData(SURL1.infoRelayURL + "/inforelay/browsefolder/", XMLString, false);
                        if (BackXML.IndexOf("<status>0</status>") == -1)
                        {
                            if (BackXML.IndexOf("<status>245</status>") >= 0)
                            {
                                ChangeNotExistCollaboration(downloadPath, strNotExist);
                            }
                            return "browse return status not 0";
                        }
                    }
                    catch
                    {
                        return "browse return status not 0";
                    }
                }
                if (ShowAllLog)
                {
                    logger.debugLog("INFO", "downloadFolder responseXML:" + BackXML);
                }
                try
                {
                    xmlDoc.LoadXml(BackXML);
                    // 取得回傳值
                    addNodes = xmlDoc.SelectNodes("browse");
                    xmlDoc = null;

                    // The reply's scrip replaces etagString. The file and folder node counts must
                    // add up to totalcount: 3 files and 2 folders against a totalcount of 7
                    // returns without touching local files.
                    etagString = addNodes.Item(0).SelectNodes("scrip").Item(0).InnerText;
                    int retcount = System.Convert.ToInt32(addNodes.Item(0).SelectNodes("page").Item(0).SelectNodes("totalcount").Item(0).InnerText);
                    fileNodes = addNodes.Item(0).SelectNodes("file");
                    folderNodes = addNodes.Item(0).SelectNodes("folder");
                    if (fileNodes.Count + folderNodes.Count != retcount)
                    {
                        return "file folder count != totalCount";
                    }
                }
                catch (Exception e)
                {
                    logger.debugLog("ERROR", "downloadFolder: browse Error." + e.Message);
                    if (ShowAllLog)
                    {
                        logger.debugLog("INFO", "downloadFolder browse XML:" + BackXML);
                    }
                    return "response XML Err";
                }
                // (step2)
                // 開始處理本地已有的檔跟目錄 將已經存在本機的檔案清出node list
                string retstr;
                // The upload step runs only when create, delete or write is allowed; otherwise it
                // counts as succeeding with "0". Its ref parameters let it replace the node lists
                // that the download step then receives.
                if (CUR.CanCreate || CUR.CanDelete || CUR.CanWrite)
                {
                    if (ShowAllLog)
                    {
                        logger.debugLog("INFO", "downloadFolder downloadFolder_Upload.");
                    }
                    retstr = downloadFolder_Upload(downloadPath, inUserId, ref fileNodes, ref folderNodes);
                    if (ShowAllLog)
                    {
                        logger.debugLog("INFO", "downloadFolder downloadFolder_Upload End:" + retstr);
                    }
                }
                else
                {
                    retstr = "0";
                }
                if (retstr != "0")
                {
                    fileNodes = null;
                    folderNodes = null;
                    logger.debugLog("ERROR", "downloadFolder: Upload Error.");
                    return "downloadFolder Upload Error";
                }

                retstr = "";
                try
                {
                    // Packer的資料夾不含本身的內容
                    if (!isBigPackerPath(downloadPath))
                    {
                        if (ShowAllLog)
                        {
                            logger.debugLog("INFO", "downloadFolder downloadFolder_download.");
                        }
                        // Any result other than "0" aborts with that reason. Success calls
                        // refreshExplore for downloadPath.
                        retstr = downloadFolder_download(downloadPath, stringID, inUserId, ref fileNodes, ref folderNodes, inPrivilege, FileSizeLimit, FileExtLimit);
                        if (ShowAllLog)
                        {
                            logger.debugLog("INFO", "downloadFolder downloadFolder_download End:" + retstr);
                        }
                        if (retstr != "0")
                        {
                            fileNodes = null;
                            folderNodes = null;
                            logger.debugLog("ERROR", "downloadFolder:" + downloadPath + " download Error.:" + retstr);
                            return "downloadFolder download Error:" + retstr;
                        }
                        refreshExplore(downloadPath);
                    }
                    // A path inside the BIGPACKER folder skips the download step and still returns
                    // "0" after the upload step.
                    fileNodes = null;
                    folderNodes = null;
                    return "0";
                }
                catch (Exception e)
                {
                    fileNodes = null;
                    folderNodes = null;
                    logger.debugLog("ERROR", "downloadFolder: Unexpected Error." + e.Message);
                    return "downloadFolder Unexpected Error";
                }
            }
            catch (Exception e)
            {
                logger.debugLog("ERROR", "downloadFolder: Unexpected Error 1." + e.Message);
                return "downloadFolder Unexpected Error1";
            }
        }

        public string downloadFolder(string downloadPath, string stringID, string inUserId, string inPrivilege, Int64 FileSizeLimit, string FileExtLimit)
        {
            // Same as the full overload with FromSpecialFolder false, so browse requests omit
            // showprivilege.
            return downloadFolder(downloadPath, stringID, inUserId, inPrivilege, FileSizeLimit, FileExtLimit, false);
        }
        /// <summary>
        /// Checks only the first special folder whose display name is BIGPACKER, comparing prefixes
        /// case-insensitively. The loop breaks at that entry whether or not downloadPath matches,
        /// and an error on any entry is ignored so the scan moves on.
        /// </summary>
        public Boolean isBigPackerPath(string downloadPath)
        {
            // 不處理packer資料夾本身
            Boolean returnB = false;
            try
            {
                for (int i = 0; i < specialFolderListCount; i++)
                {
                    try
                    {
                        if (specialFolderDisplayList[i] == "BIGPACKER")
                        {
                            if (downloadPath.ToLower().StartsWith(specialFolderLocalPathList[i].ToLower()))
                            {
                                returnB = true;
                            }
                            break;
                        }
                    }
                    catch
                    {
                    }
                }
            }
            catch (Exception e)
            {
                logger.debugLog("ERROR", "isBigPackerPath: Unexpected Error." + e.Message);
            }
            return returnB;
        }


        /// <summary>
        /// Runs the file step and then the folder step even when the first fails. The result starts
        /// as "0": a file failure gives "File:x", and a folder failure is appended after a comma,
        /// so only folders failing gives "0,Folder:y". The caller treats anything but "0" as an
        /// error.
        /// </summary>
        public string downloadFolder_Upload(string downloadPath, string inUserId, ref XmlNodeList fileNodes, ref XmlNodeList folderNodes)
        {
            string restr = "0";
            string restr2;
            string restr3;
            // (step2)
            //處理檔案
            restr2 = downloadFolder_MoveFile(downloadPath, ref fileNodes, inUserId);
            if (restr2 != "0")
            {
                if (ShowAllLog)
                {
                    logger.debugLog("INFO", "downloadFolder_Upload downloadPath:" + downloadPath + ",MoveFile rstr:" + restr2);
                }
                restr = "File:" + restr2;
            }

            // (step3)
            // 處理目錄
            restr3 = downloadFolder_MoveFolder(downloadPath, ref folderNodes, inUserId);
            if (restr3 != "0")
            {
                if (ShowAllLog)
                {
                    logger.debugLog("INFO", "downloadFolder_Upload downloadPath" + downloadPath + ",MoveFolder rstr:" + restr3);
                }
                if (restr.Length > 0)
                {
                    restr = restr + ",Folder:" + restr3;
                }
                else
                {
                    restr = "Folder:" + restr3;
                }
            }

            return restr;
        }

        /// <summary>
        /// Downloads files and then subfolders, running the folder step even when the file step
        /// failed. The result stays empty unless a step fails or both succeed.
        /// </summary>
        public string downloadFolder_download(string downloadPath, string stringID, string inUserId, ref XmlNodeList fileNodes, ref XmlNodeList folderNodes, string inPrivilege, Int64 FileSizeLimit, string FileExtLimit)
        {
            // 有檔案的話下
            // (step4)
            // 處理server上與local端本機不同存在的"檔"
            download_F_Return download_status;
            string restr3;
            string restr = "";
            //先處理檔案
            download_status = downloadFolder_downloadFile(downloadPath, stringID, inUserId, ref fileNodes, inPrivilege, FileSizeLimit, FileExtLimit);
            if (ShowAllLog)
            {
                logger.debugLog("INFO", "downloadFolder downloadFolder_downloadFile End:" + download_status);
            }
            if (download_status.status != download_F_status.download_ok) 
            {
                if (ShowAllLog)
                {
                    logger.debugLog("INFO", "downloadFolder_download downloadPath" + downloadPath + ",downloadFile rstr:" + download_status);
                }
                restr = "File:" + download_status;
            }

            // (step5)
            // 處理server上與local端本機不同存在的"檔夾"
            restr3 = downloadFolder_downloadFolder(downloadPath, stringID, inUserId, ref folderNodes, inPrivilege, FileSizeLimit, FileExtLimit);
            if (ShowAllLog)
            {
                logger.debugLog("INFO", "downloadFolder downloadFolder_downloadFolder End:" + restr3);
            }
            if (restr3 != "0")
            {
                if (ShowAllLog)
                {
                    logger.debugLog("INFO", "downloadFolder_download downloadPath" + downloadPath + ",downloadFolder rstr:" + restr3);
                }
                if (restr.Length > 0)
                {
                    restr = restr + ",Folder:" + restr3;
                }
                else
                {
                    restr = "Folder:" + restr3;
                }
            }

            // 看起來沒有異常 下載成功
            if (restr3 == "0" && download_status.status == download_F_status.download_ok)
            {
                // Only when both steps succeed does the folder's mirror get its server ID and
                // presentation "1", with "0" returned. Otherwise the result carries "File:" and/or
                // "Folder:" text.
                setMirrorValue("FOLDER_ID", downloadPath, stringID);
                setMirrorValue("PRESENTATION", downloadPath, "1");
                restr = "0";
            }

            return restr;
        }

    }
}
