/*
 * Uploads a local folder tree to a remote service and keeps the per-user registry lists that
 * backup and sync read. uploadFolder works in one of two modes. In statistics mode (computeStat)
 * it only counts files and sizes. In upload mode it creates the remote folder, or reuses one,
 * through XML requests sent with postData, and stores the remote id in the mirror store under
 * FOLDER_ID. It then uploads each file that is not excluded, with retries, recurses into each
 * subfolder, and finally sets the folder's PRESENTATION value to "1" or "0". isInExcludeList makes
 * every skip decision by combining file attributes, the backup rule keys, the excluded file types
 * and the sync, special and excluded folder paths. The recent-list updaters push a new entry into
 * slot "0" of a capped registry list, and updateProblemFileList replaces any earlier record for
 * the same path with a new timestamped one.
 */
using System;
using System.IO;
using System.Linq;
using System.Management;
using System.Threading;
using System.Web;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;

using Microsoft.VisualBasic;
using Microsoft.Win32;




namespace RalvoRio.Yostore
{
 partial class BulkProcess
    {
     /// <summary>
     /// Returns true when every file and subfolder was handled without a recorded error, and also
     /// when a stop request arrives partway through an upload. Returns false on failed input
     /// checks, on server error statuses, on a failed subfolder and on any exception. Recursive
     /// calls pass every argument unchanged except the parent id, which becomes this folder's
     /// remote id. FromUploadFolder is only handed on to the recursion.
     /// </summary>
     public bool uploadFolder(string folderFullPath, string parentFolderID, bool isBackup, bool computeStat, bool isTriggered, bool FromUploadFolder, long FileSizeLimit, string FileExtLimit)
        {
            try
            {
                // A parent id equal to the literal "system.notfund" is refused before any request
                // is made or any state changes.
                if (parentFolderID == "system.notfund")
                {
                    logger.debugLog("ERROR", "uploadFolder(): invalid parentFolderID");
                    return false;
                }

                // When this is empty or equals userID, requests are sent as the current user. Any
                // other value puts that id into the requests and adds the shared or group-aware
                // flags.
                string specialFolderUserId = GetspecialFolderUerId(folderFullPath);
                string[] fileList;
                string[] subfolderList;
                // folderID stays empty in statistics mode. That mode never uploads, so the id is
                // not needed there.
                string folderID = "";
                string currentValue = "";

                // Upload mode: validate, then create or reuse the remote folder. The else branch
                // below only counts the folder for statistics.
                if (!computeStat)
                {
                    int tryToInt32;
                    try
                    {
                        // This only checks that the id parses as a 32-bit integer. For example,
                        // "-5" passes, while "abc" or "99999999999" log an error and return false.
                        // The parsed value itself is never used.
                        tryToInt32 = Convert.ToInt32(parentFolderID);
                    }
                    catch
                    {
                        logger.debugLog("ERROR!", "parentFolderID error: " + parentFolderID);
                        return false;
                    }

                    if (isStopOpNow(isBackup))
                    {
                        return false;
                    }

                    // An empty token stops the call. The status-2 branches below clear
                    // tokenString, so every later call returns false here until a new token is
                    // set.
                    if (tokenString == "")
                    {
                        return false;
                    }

                    // On the first request the scrip element carries "system.new". After that,
                    // each successful create or propfind response replaces etagString with the
                    // scrip the server returns.
                    if (etagString == "")
                    {
                        etagString = "system.new";
                    }

                    folderFullPath.Split('\\');
                    String folderName = new DirectoryInfo(folderFullPath).Name;

                    // The mirror FOLDER_ID entry caches the remote id for this path. When an id is
                    // present, creation is skipped and the stored id is reused in the else branch
                    // below.
                    currentValue = getMirrorValue("FOLDER_ID", folderFullPath);
                    if (currentValue == "" && currentValue != "system.folder")
                    {
                        string createRequest = "";
                        string createResponse = "";

                        XmlDocument createResponseXMLDoc = new XmlDocument();
                        createResponseXMLDoc.XmlResolver = null;
                        // Sets the folder's presentation to "0" before contacting the server, so
                        // it is not shown as complete while creation is still in progress.
                        changePresentation(folderFullPath, "0", isBackup, true);

                        XmlNodeList createResponseXMLDocList;
                        string computerseq;
                        // The computerseq element is sent only for backup requests. Sync requests
                        // leave it out entirely.
                        if (isBackup)
                        {
                            computerseq = "<computerseq>" + ComputerSeq + "</computerseq>";
                        }
                        else
                        {
                            computerseq = "";
                        }

                        // All three timestamps use the current time, in whole seconds since
                        // unix_start_time, instead of the folder's real times. Convert.ToUInt64
                        // rounds the fraction, so 1000.6 seconds becomes "1001".
                        var ts = (DateTime.UtcNow - unix_start_time);
                        var totalSeconds = ts.TotalSeconds;
                        string timestampString = Convert.ToUInt64(totalSeconds).ToString();

                        string infoXml = "";
                        try
                        {
                            // finfo receives the lower-cased FileAttributes text, for example
                            // "directory" or "hidden, directory". If the attributes cannot be read
                            // it stays empty and the request is still sent.
                            var infoDirectoryInfo = new DirectoryInfo(folderFullPath);
                            infoXml = infoDirectoryInfo.Attributes.ToString().ToLower();
                        }
                        catch
                        {
                        }

                        // Repeats the request only while the response contains status 999,
                        // sleeping MaxConnRetrySleepSec_NotFailFunction seconds between tries. Any
                        // other response ends the loop. If every try returns 999, that response
                        // reaches the final else and the call fails. If the retry count is zero,
                        // createResponse stays "" and fails the same way.
                        for (int retry = 0; retry < MaxConnRetryCount_NotFailFunction; retry++)
                        {
                            // Same request as the shared branch, except that it carries the user's
                            // own id and no isgroupaware element.
                            if ((specialFolderUserId == userID) || (string.IsNullOrEmpty(specialFolderUserId)))
                            {
                                createRequest = "<create>" +
                                              "<token>" + tokenString + "</token>" +
                                              "<scrip>" + etagString + "</scrip>" +
                                              "<userid>" + userID + "</userid>" +
                                              "<parent>" + parentFolderID + "</parent>" +
                                              computerseq +
                                              "<display>" + Obsaza.Utility.SimpleBase64.Encode(folderName) + "</display>" +
                                              "<isencrypted>0</isencrypted>" +
                                              "<attribute>" +
                                              "<creationtime>" + timestampString + "</creationtime>" +
                                              "<lastaccesstime>" + timestampString + "</lastaccesstime>" +
                                              "<lastwritetime>" + timestampString + "</lastwritetime>" +
                                              "<finfo>" + infoXml + "</finfo>" +
                                              "</attribute>" +
                                              "<issharing>0</issharing>" +
                                              "</create>";

                                createResponse = postData(SURL1.infoRelayURL + "/folder/create/", createRequest, isBackup);
                            }
                            else
                            {
                                // Shared-folder variant. It carries the owner id from
                                // specialFolderUserId and isgroupaware=1, and passes an extra true
                                // argument to postData.
                                createRequest = "<create>" +
                                              "<token>" + tokenString + "</token>" +
                                              "<scrip>" + etagString + "</scrip>" +
                                              "<userid>" + specialFolderUserId + "</userid>" +
                                              "<parent>" + parentFolderID + "</parent>" +
                                              computerseq +
                                              "<display>" + Obsaza.Utility.SimpleBase64.Encode(folderName) + "</display>" +
                                              "<isencrypted>0</isencrypted>" +
                                              "<attribute>" +
                                              "<creationtime>" + timestampString + "</creationtime>" +
                                              "<lastaccesstime>" + timestampString + "</lastaccesstime>" +
                                              "<lastwritetime>" + timestampString + "</lastwritetime>" +
                                              "<finfo>" + infoXml + "</finfo>" +
                                              "</attribute>" +
                                              "<issharing>0</issharing>" +
                                              "<isgroupaware>1</isgroupaware>" +
                                              "</create>";
                                createResponse = postData(SURL1.infoRelayURL + "/folder/create/", createRequest, isBackup, true);
                            }



                            // Status checks are substring searches on the raw response text.
                            // Because the closing tag is part of the search, "<status>2</status>"
                            // cannot match a response that contains "<status>20</status>".
                            if (createResponse.IndexOf("<status>999</status>") == -1)
                            {
                                break;
                            }

                            Thread.Sleep(MaxConnRetrySleepSec_NotFailFunction * 1000);
                        }

                        // Status 2: calls CallApiStatus2OP and clears the token, which makes later
                        // calls stop at the empty-token check.
                        if (createResponse.IndexOf("<status>2</status>") != -1)
                        {
                            CallApiStatus2OP();
                            tokenString = "";
                            fileList = null;
                            subfolderList = null;
                            createResponseXMLDoc = null;
                            logger.debugLog("ERROR", "uploadFolder status 2");
                            return false;
                        }
                        // Statuses 20 and 22 are both passed to CallApiStatusNeedResetPwd with
                        // their code, and the call fails.
                        if (createResponse.IndexOf("<status>20</status>") != -1)
                        {
                            logger.debugLog("ERROR", "uploadFolder: status 20");
                            CallApiStatusNeedResetPwd("20");
                            return false;
                        }
                        if (createResponse.IndexOf("<status>22</status>") != -1)
                        {
                            logger.debugLog("ERROR", "uploadFolder: status 22");
                            CallApiStatusNeedResetPwd("22");
                            return false;
                        }

                        // Status 218: clears this folder's FOLDER_ID and PRESENTATION entries,
                        // both under the name from SystemIODirectoryGetName and, for PRESENTATION,
                        // under the full path. It then deletes the parent's mirror and marks the
                        // parent "0". In backup mode it also runs CheckPCFolder and calls
                        // PCFolderNotExist when that returns false.
                        if (createResponse.IndexOf("<status>218</status>") != -1)
                        {
                            createResponseXMLDoc = null;
                            setMirrorValue("FOLDER_ID", SystemIODirectoryGetName(folderFullPath), "");
                            setMirrorValue("PRESENTATION", SystemIODirectoryGetName(folderFullPath), "");
                            setMirrorValue("PRESENTATION", folderFullPath, "");
                            uploadingFlag = false;
                            logger.debugLog("ERROR", "uploadFolder status 218");
                            deleteMirror(FSIO_GetFItemParentFolderPath(folderFullPath));
                            setMirrorValue("PRESENTATION", FSIO_GetFItemParentFolderPath(folderFullPath), "0");

                            if (isBackup)
                            {
                                if (CheckPCFolder() == false)
                                {
                                    PCFolderNotExist();
                                }
                            }

                            return false;
                        }
                        else if (createResponse.IndexOf("<status>214</status>") != -1)
                        {
                            if (IsNumeric(parentFolderID))
                            {
                                if (Convert.ToInt64(parentFolderID) < -20)
                                {
                                    logger.debugLog("ERROR", "uploadFolder : propfind parent folder id number over range:" + parentFolderID);
                                    fileList = null;
                                    subfolderList = null;
                                    createResponseXMLDoc = null;
                                    return false;
                                }
                            }
                            else
                            {
                                logger.debugLog("ERROR", "uploadFolder : propfind parent folder id not Numeric:" + parentFolderID);
                                fileList = null;
                                subfolderList = null;
                                createResponseXMLDoc = null;
                                return false;
                            }
                            logger.debugLog("ERROR", "uploadFolder status 214");
                            if ((specialFolderUserId == userID) || (string.IsNullOrEmpty(specialFolderUserId)))
                            {
                                createRequest = "<propfind>" +
                                  "<token>" + tokenString + "</token>" +
                                  "<scrip>" + etagString + "</scrip>" +
                                  "<userid>" + userID + "</userid>" +
                                  "<parent>" + parentFolderID + "</parent>" +
                                  "<find>" + Obsaza.Utility.SimpleBase64.Encode(folderName) + "</find>" +
                                  "<type>system.folder</type>" +
                                  "</propfind>";
                            }
                            else
                            {
                                createRequest = "<propfind>" +
                                  "<token>" + tokenString + "</token>" +
                                  "<scrip>" + etagString + "</scrip>" +
                                  "<userid>" + specialFolderUserId + "</userid>" +
                                  "<parent>" + parentFolderID + "</parent>" +
                                  "<find>" + Obsaza.Utility.SimpleBase64.Encode(folderName) + "</find>" +
                                  "<type>system.folder</type>" +
                                  "<isshared>1</isshared>" +
                                  "</propfind>";
                            }
                            // The propfind request has no retry loop, so a single 999 response
                            // returns false. Statuses 2, 20 and 22 are handled the same way as in
                            // the create branch.
                            createResponse = postData(SURL1.infoRelayURL + "/find/propfind/", createRequest, isBackup);
                            if (createResponse.IndexOf("<status>2</status>") != -1)
                            {
                                CallApiStatus2OP();
                                tokenString = "";
                                fileList = null;
                                subfolderList = null;
                                createResponseXMLDoc = null;
                                return false;
                            }
                            if (createResponse.IndexOf("<status>20</status>") != -1)
                            {
                                logger.debugLog("ERROR", "uploadFolder propfind: status 20");
                                CallApiStatusNeedResetPwd("20");
                                return false;
                            }
                            if (createResponse.IndexOf("<status>22</status>") != -1)
                            {
                                logger.debugLog("ERROR", "uploadFolder propfind: status 22");
                                CallApiStatusNeedResetPwd("22");
                                return false;
                            }
                            if (createResponse.IndexOf("<status>999</status>") != -1)
                            {
                                fileList = null;
                                subfolderList = null;
                                createResponseXMLDoc = null;
                                return false;
                            }

                            // The code expects a propfind root with scrip, type and id children.
                            // If a node is missing, Item(0) returns null and the next call throws.
                            // The outer catch then marks the folder "0" and returns false.
                            createResponseXMLDoc.LoadXml(createResponse);
                            createResponseXMLDocList = createResponseXMLDoc.SelectNodes("propfind");
                            etagString = createResponseXMLDocList.Item(0).SelectNodes("scrip").Item(0).InnerText;
                            // The found item is reused only when its type is system.folder. Any
                            // other type returns false.
                            if (createResponseXMLDocList.Item(0).SelectNodes("type").Item(0).InnerText == "system.folder")
                            {
                                folderID = createResponseXMLDocList.Item(0).SelectNodes("id").Item(0).InnerText;
                                logger.debugLog("INFO", "reused folder, folderID = " + folderID);
                            }
                            else
                            {
                                fileList = null;
                                subfolderList = null;
                                createResponseXMLDoc = null;
                                return false;
                            }
                        }
                        else if (createResponse.IndexOf("<status>0</status>") != -1)
                        {
                            createResponseXMLDoc.LoadXml(createResponse);
                            createResponseXMLDocList = createResponseXMLDoc.SelectNodes("create");
                            etagString = createResponseXMLDocList.Item(0).SelectNodes("scrip").Item(0).InnerText;
                            folderID = createResponseXMLDocList.Item(0).SelectNodes("id").Item(0).InnerText;
                            logger.debugLog("INFO", "created a new folder, folderID = " + folderID);
                        }
                        else
                        {
                            fileList = null;
                            subfolderList = null;
                            createResponseXMLDoc = null;
                            return false;
                        }

                        // Recording the id lets later calls for this path skip creation. The
                        // folder is counted in this path's rule statistics and in the totals kept
                        // under the "" key.
                        setMirrorValue("FOLDER_ID", folderFullPath, folderID);
                        addRuleStatValue(folderFullPath, "TotalFolders", 1);
                        addRuleStatValue("", "TotalFolders", 1);
                        createResponseXMLDoc = null;
                    }
                    else
                    {
                        // A reused id from the mirror is not counted again in TotalFolders.
                        folderID = currentValue;
                    }
                }
                else
                {
                    // Statistics mode counts the folder only if it already has a remote id
                    // recorded.
                    if (getMirrorValue("FOLDER_ID", folderFullPath) != "")
                    {
                        addRuleStatValue(folderFullPath, "TotalFolders", 1);
                        addRuleStatValue("", "TotalFolders", 1);
                    }
                }

                // isErrorOccurred decides the return value, and isAllUploadWaitPRESENTATION_1
                // decides the folder's final presentation. A file that only runs out of retries
                // clears the second flag but not the first, so the folder is marked "0" yet the
                // call can still return true.
                bool isErrorOccurred = false;
                bool isAllUploadWaitPRESENTATION_1 = true;
                // If the directory no longer exists, files and subfolders are skipped and the
                // method returns true.
                if (Directory.Exists(folderFullPath))
                {
                    fileList = SystemIODirectoryGetFiles(folderFullPath, "*.*");
                    subfolderList = SystemIODirectoryGetDirectories(folderFullPath, "*");
                    // On the first visit, a folder with any files or subfolders starts at "0" and
                    // an empty folder starts at "1".
                    if (getPresentation(folderFullPath) == "")
                    {
                        if ((fileList.Length != 0) || (subfolderList.Length != 0))
                        {
                            setPresentation(folderFullPath, "0", isBackup);
                        }
                        else
                        {
                            setPresentation(folderFullPath, "1", isBackup);
                        }
                        refreshExplore(folderFullPath);
                    }

                    for (int i = 0; i < fileList.Length; i++)
                    {
                        // Excluded files are skipped completely: they are not counted, uploaded or
                        // marked.
                        if (isInExcludeList(fileList[i], isBackup) == false)
                        {
                            // Statistics mode: every file that is not excluded adds to TotalFiles
                            // and TotalSize, and FILE_STAT is set to "1" for it before the limits
                            // are checked.
                            if (computeStat)
                            {
                                Thread.Sleep(5);
                                long tmpFileSize = getFileSize(fileList[i]);
                                addRuleStatValue(fileList[i], "TotalFiles", 1);
                                addRuleStatValue(fileList[i], "TotalSize", tmpFileSize);
                                addRuleStatValue("", "TotalFiles", 1);
                                addRuleStatValue("", "TotalSize", tmpFileSize);
                                setMirrorValue("FILE_STAT", fileList[i], "1");

                                bool fileSelectionRequirement = true;
                                // A FileSizeLimit of 0 or less means no limit. For example, with a
                                // limit of 1048576, a 2000000-byte file is recorded as
                                // "-221:1048576", set to "0", and its FILE_STAT2 is cleared. The
                                // extension check runs only when the size check passes.
                                if (FileSizeLimit > 0 && tmpFileSize > FileSizeLimit)
                                {
                                    logger.debugLog("INFO", "uploadFolder upload File pass(1), fileSize>" + FileSizeLimit + "   Path:" + fileList[i]);
                                    if (isBackup)
                                    {
                                        updateProblemFileList(fileList[i], "-221:" + FileSizeLimit, ProblemFilesType.backup);
                                    }
                                    else
                                    {
                                        updateProblemFileList(fileList[i], "-221:" + FileSizeLimit, ProblemFilesType.sync_scan_local);
                                    }
                                    setPresentation(fileList[i], "0", isBackup);
                                    setMirrorValue("FILE_STAT2", fileList[i], "");
                                    fileSelectionRequirement = false;
                                }
                                else if (IsFileExtCanSync(fileList[i], FileExtLimit) == false)
                                {
                                    logger.debugLog("INFO", "scanAFolder upload File(from folder) pass(3), file Ext Limit(" + FileExtLimit + "), Path:" + fileList[i]);
                                    if (isBackup)
                                    {
                                        updateProblemFileList(fileList[i], "-100", ProblemFilesType.backup);
                                    }
                                    else
                                    {
                                        updateProblemFileList(fileList[i], "-100", ProblemFilesType.sync_scan_local);
                                    }
                                    setPresentation(fileList[i], "0", isBackup);
                                    setMirrorValue("FILE_STAT2", fileList[i], "");
                                    fileSelectionRequirement = false;
                                }
                                if (fileSelectionRequirement)
                                {
                                    // Files already marked "1" count as processed and get
                                    // FILE_STAT2 "1". Files with no presentation yet are set to
                                    // "0".
                                    if (getPresentation(fileList[i]) == "1")
                                    {
                                        addRuleStatValue(fileList[i], "ProcessedFiles", 1);
                                        addRuleStatValue(fileList[i], "ProcessedSize", tmpFileSize);
                                        addRuleStatValue("", "ProcessedFiles", 1);
                                        addRuleStatValue("", "ProcessedSize", tmpFileSize);
                                        setMirrorValue("FILE_STAT2", fileList[i], "1");
                                    }
                                    else if (getPresentation(fileList[i]) == "")
                                    {
                                        setPresentation(fileList[i], "0", isBackup);
                                        setMirrorValue("FILE_STAT2", fileList[i], "");
                                    }
                                }
                            }
                            else
                            {
                                // Upload mode: each file is tried up to MaxConnRetryCount times,
                                // and only while multi_retry is true.
                                Thread.Sleep(15);

                                // The initial values count as a failure. If the loop never runs,
                                // because MaxConnRetryCount is 0 or multi_retry is false, the file
                                // takes the failure path below.
                                uploadFile_Return uploadFileResult = new uploadFile_Return();
                                uploadFileResult.Status = -999;
                                uploadFileResult.UpoadOK = false;

                                int retry = 0;
                                for (; retry < MaxConnRetryCount && multi_retry; retry++)
                                {
                                    long tmpFileSize = getFileSize(fileList[i]);
                                    // The FILE_STAT mark keeps retries and later passes from
                                    // adding this file to the totals twice. FILE_STAT2 does the
                                    // same for the processed counters below.
                                    if (getMirrorValue("FILE_STAT", fileList[i]) == "")
                                    {
                                        addRuleStatValue(fileList[i], "TotalFiles", 1);
                                        addRuleStatValue(fileList[i], "TotalSize", tmpFileSize);
                                        addRuleStatValue("", "TotalFiles", 1);
                                        addRuleStatValue("", "TotalSize", tmpFileSize);
                                        setMirrorValue("FILE_STAT", fileList[i], "1");
                                    }
                                    // If UploadFileStatusHandler_Pre refuses the file, no further
                                    // attempts are made. isErrorOccurred is not set, but the
                                    // failure handling after the loop still runs. Setting retry
                                    // here only changes the value written to the log.
                                    if (!UploadFileStatusHandler_Pre(isBackup, fileList[i], FileSizeLimit, FileExtLimit))
                                    {
                                        retry = MaxConnRetryCount;
                                        break;
                                    }
                                    // A stop request returns true at once, without setting this
                                    // folder's final presentation.
                                    if (isStopOpNow(isBackup))
                                    {
                                        return true;
                                    }

                                    // ******************************UploadFile******************************
                                    uploadFileResult = uploadFile(fileList[i], folderID, isBackup, computeStat, (i + 1) == fileList.Length, isTriggered);
                                    // ******************************UploadFile******************************

                                    if (isStopOpNow(isBackup))
                                    {
                                        return true;
                                    }


                                    // On success the processed counters are added once, guarded by
                                    // FILE_STAT2, and the file is marked "1".
                                    if (uploadFileResult.UpoadOK)
                                    {
                                        if (getMirrorValue("FILE_STAT2", fileList[i]) == "")
                                        {
                                            addRuleStatValue(fileList[i], "ProcessedFiles", 1);
                                            addRuleStatValue(fileList[i], "ProcessedSize", tmpFileSize);
                                            addRuleStatValue("", "ProcessedFiles", 1);
                                            addRuleStatValue("", "ProcessedSize", tmpFileSize);
                                            setMirrorValue("FILE_STAT2", fileList[i], "1");
                                        }
                                        setMirrorValue("PRESENTATION", fileList[i], "1");
                                        break;
                                    }


                                    // If the After or Risk handler rejects the result, retrying
                                    // stops and an error is recorded, so this call returns false.
                                    if (!UploadFileStatusHandler_After(uploadFileResult))
                                    {
                                        retry = MaxConnRetryCount;
                                        isErrorOccurred = true;
                                        break;
                                    }
                                    if (!UploadFileStatusHandler_Risk(uploadFileResult, isBackup, fileList[i]))
                                    {
                                        retry = MaxConnRetryCount;
                                        isErrorOccurred = true;
                                        break;
                                    }
                                    // The file is marked "0" before the next try. If it has been
                                    // deleted in the meantime, retrying stops.
                                    setMirrorValue("PRESENTATION", fileList[i], "0");

                                    if (System.IO.File.Exists(fileList[i]) == false)
                                    {
                                        break;
                                    }

                                    Thread.Sleep(MaxConnRetrySleep * 1000);
                                }
                                // A failed file marks every parent "0" through
                                // SetAllParentPRESENTATION, adds to OBPD.EventInOffLine and writes
                                // a "Fail" history entry. For sync it also clears lastChangeSeq.
                                if (!uploadFileResult.UpoadOK)
                                {
                                    logger.debugLog("INFO", "upload file error! retry=" + Convert.ToString(retry));
                                    if (!isBackup)
                                    {
                                        lastChangeSeq = "";
                                    }
                                    isAllUploadWaitPRESENTATION_1 = false;
                                    SetAllParentPRESENTATION(fileList[i], "0");
                                    OBPD.EventInOffLine = OBPD.EventInOffLine + 1;
                                    logger.addHistory("upload:" + fileList[i], "Fail", isBackup);
                                }
                            }

                        }
                    }

                    // Subfolders are processed after all files. Each one gets this folder's remote
                    // id as its parent.
                    for (int i = 0; i < subfolderList.Length; i++)
                    {
                        if (!isInExcludeList(subfolderList[i], isBackup))
                        {
                            bool reuploadSubfolderSuccessful = true;

                            for (int retry = 0; retry < MaxConnRetryCount && multi_retry; retry++)
                            {
                                // lasterror is shared state set outside this method. "224" is
                                // reset once it has been seen. "NOT_EXIST" and "218" are left set,
                                // so each remaining subfolder also stops at once. Stopping before
                                // any attempt leaves reuploadSubfolderSuccessful true, so such a
                                // subfolder is not counted as failed.
                                if (lasterror == "224")
                                {
                                    retry = MaxConnRetryCount;
                                    lasterror = "";
                                    break;
                                }
                                if (lasterror == "NOT_EXIST")
                                {
                                    retry = MaxConnRetryCount;
                                    break;
                                }
                                // Applies the same parent cleanup as the status-218 branch above.
                                // Only in backup mode is CheckPCFolder checked.
                                if (lasterror == "218")
                                {
                                    deleteMirror(FSIO_GetFItemParentFolderPath(folderFullPath));
                                    setMirrorValue("PRESENTATION", FSIO_GetFItemParentFolderPath(folderFullPath), "0");
                                    retry = MaxConnRetryCount;

                                    if (isBackup == false)
                                    {
                                        break;
                                    }

                                    if (CheckPCFolder() == false)
                                    {
                                        PCFolderNotExist();
                                    }

                                    retry = MaxConnRetryCount;
                                    break;
                                }

                                reuploadSubfolderSuccessful = uploadFolder(subfolderList[i], folderID, isBackup, computeStat, isTriggered, FromUploadFolder, FileSizeLimit, FileExtLimit);

                                // A successful subfolder marks this folder "1" right away. The
                                // final block below can change it back to "0".
                                if (reuploadSubfolderSuccessful)
                                {
                                    setMirrorValue("PRESENTATION", folderFullPath, "1");
                                    break;
                                }

                                logger.debugLog("INFO", "upload folder error! retry=" + Convert.ToString(retry));
                                Thread.Sleep(MaxConnRetrySleep * 1000);
                            }
                            if (!reuploadSubfolderSuccessful)
                            {
                                isAllUploadWaitPRESENTATION_1 = false;
                                isErrorOccurred = true;
                            }
                        }
                    }

                    // The final presentation is set only in upload mode, from whether every file
                    // and subfolder succeeded.
                    if (!computeStat)
                    {
                        if (isAllUploadWaitPRESENTATION_1)
                        {
                            setMirrorValue("PRESENTATION", folderFullPath, "1");
                        }
                        else
                        {
                            setMirrorValue("PRESENTATION", folderFullPath, "0");
                        }
                        refreshExplore(folderFullPath);
                    }
                }
                fileList = null;
                subfolderList = null;
                if (isErrorOccurred)
                {
                    return false;
                }
                else
                {
                    return true;
                }
            }
            catch (Exception ex)
            {
         // Any exception logs the path, marks the folder "0" and fails the call. The recursion
         // treats this like any other failed subfolder.
         logger.debugLog("ERROR", "upload folder error:" + folderFullPath + "==" + ex.Message);
                changePresentation(folderFullPath, "0", isBackup, true);
                return false;
            }
        }

 //***********************Private***********************
 private void resetMySyncFolderChangeSeq() 
            {
            try
            {

                // Sets the MySyncFolder value under the per-user ChangeSeq key to an empty string.
                // Any error is logged and ignored.
                RegistryKey PCsyncChangeSeqRegistryKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\ChangeSeq"), RegistryKeyPermissionCheck.ReadWriteSubTree);

                PCsyncChangeSeqRegistryKey.SetValue("MySyncFolder", "");
                PCsyncChangeSeqRegistryKey.Close();
            }
            catch (Exception e)
            {
                logger.debugLog("ERROR", "resetMySyncFolderChangeSeq err:" + e.Message);
            }
 }
        
 /// <summary>
 /// Backup rules are stored as value names, one path per name. Only the names are returned, not
 /// their data.
 /// </summary>
 private string[] readBackupRule()
 {
     return (Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\BackupRule"))).GetValueNames();
 }

        /// <summary>
        /// Returns true when uploadPath equals an existing file rule, or lies below an existing
        /// directory rule, compared without regard to case. Rules for paths that no longer exist
        /// are ignored. Example: the rule "D:\Work\" is trimmed to "d:\work", so "D:\Work\a.txt"
        /// matches while "D:\Work" and "D:\Workshop\a" do not.
        /// </summary>
        private bool CheckBackupRules(string uploadPath)
        {
            string[] backupRuleList = readBackupRule();

            for (int i = 0; i < backupRuleList.Length; i++)
            {
                if (File.Exists(backupRuleList[i]))
                {
                    // 選檔案
                    if (uploadPath.ToLower() == backupRuleList[i].ToLower())
                    {
                        return true; // include
                    }
                }
                else if (Directory.Exists(backupRuleList[i]))
                {
                    if (backupRuleList[i].ToLower().EndsWith("\\"))
                    {
                        backupRuleList[i] = backupRuleList[i].ToLower().Substring(0, backupRuleList[i].ToLower().Length - 1);
                    }
                    // 選資料夾
                    if (uploadPath.ToLower().StartsWith(backupRuleList[i].ToLower() + "\\"))
                    {
                        return true; // include
                    }
                }
            }
            return false; // not include
        }
        
 private string[] readBackupExcluRule()
 {
     return (Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\BackupExcluRule"))).GetValueNames();
 }

 /// <summary>
 /// Returns the data of the first rule whose name is a case-insensitive prefix of path, or "" when
 /// none matches or a registry error occurs. The order of GetValueNames decides which rule wins.
 /// The match has no separator check, so the rule "d:\work" also matches "d:\workshop\x".
 /// isInExcludeList applies the file-type list only when this returns "0".
 /// </summary>
 private string CheckBackupRule(string path)
        {
            string tmp = "";
     try
     {
         RegistryKey regKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\BackupRule"));
         string[] backupRuleList = regKey.GetValueNames();
         for (int i = 0; i < backupRuleList.Length; i++)
         {
             if (path.ToLower().StartsWith(backupRuleList[i].ToLower()))
             {
                 tmp = (string)regKey.GetValue(backupRuleList[i]);
                 break;
             }
         }
         regKey.Close();
     }
     catch
     {
     }
     return tmp;
 }

        private void updateRecentSyncFileList(string input)
        {
            int numberOfMax = 10;
            // The array is sized from the default before NumberOfFiles is read, so it always holds
            // 10 slots. numberOfMax only limits how many existing values are copied.
            string[] tempValueArray = new string[numberOfMax];
            tempValueArray[0] = input;

            try
            {
                RegistryKey regKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\RecentSyncFiles"));
                numberOfMax = Convert.ToInt32((string)regKey.GetValue("NumberOfFiles"));
                if (numberOfMax <= 0)
                {
                    numberOfMax = 10;
                }

                regKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\RecentSyncFiles\\Files"));
                string[] RecentSyncFilesKey = regKey.GetValueNames();
                for (int i = 0; i < RecentSyncFilesKey.Length; i++)
                {
                    // At most numberOfMax - 1 old values are kept, which leaves room for the new
                    // entry in slot 0.
                    if (i >= numberOfMax - 1)
                    {
                        break;
                    }
                    tempValueArray[i + 1] = (string)regKey.GetValue(RecentSyncFilesKey[i]);
                }

                for (int i = 0; i < tempValueArray.Length; i++)
                {
                    // Slots are written under the names "0", "1" and so on, which sets the order
                    // the next call reads them in.
                    regKey.SetValue(Convert.ToString(i), tempValueArray[i]);
                }
                regKey.Close();
                regKey = null;
            }
            catch
            {
            }
        }
 /// <summary>
 /// Uses the same push-to-front scheme as updateRecentSyncFileList, on the RecentCollaborationFiles
 /// key.
 /// </summary>
 private void updateRecentCollaborationFileList(string input)
        {
            int numberOfMax = 10;
            string[] tempValueArray = new string[numberOfMax];
            tempValueArray[0] = input;

            try
            {
                RegistryKey regKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\RecentCollaborationFiles"));
                numberOfMax = Convert.ToInt32((string)regKey.GetValue("NumberOfFiles"));
                if (numberOfMax <= 0)
                {
                    numberOfMax = 10;
                }

                regKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\RecentCollaborationFiles\\Files"));
                string[] RecentSyncFilesKey = regKey.GetValueNames();
                for (int i = 0; i < RecentSyncFilesKey.Length; i++)
                {
                    if (i >= numberOfMax - 1)
                    {
                        break;
                    }
                    tempValueArray[i + 1] = (string)regKey.GetValue(RecentSyncFilesKey[i]);
                }

                for (int i = 0; i < tempValueArray.Length; i++)
                {
                    regKey.SetValue(Convert.ToString(i), tempValueArray[i]);
                }
                regKey.Close();
                regKey = null;
            }
            catch
            {
            }
        }
 /// <summary>
 /// Uses the same push-to-front scheme as updateRecentSyncFileList, on the RecentTeamFiles key.
 /// </summary>
 private void updateRecentTeamFileList(string input)
        {
            int numberOfMax = 10;
            string[] tempValueArray = new string[numberOfMax];
            tempValueArray[0] = input;

            try
            {
                RegistryKey regKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\RecentTeamFiles"));
                numberOfMax = Convert.ToInt32((string)regKey.GetValue("NumberOfFiles"));
                if (numberOfMax <= 0)
                {
                    numberOfMax = 10;
                }

                regKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\RecentTeamFiles\\Files"));
                string[] RecentSyncFilesKey = regKey.GetValueNames();
                for (int i = 0; i < RecentSyncFilesKey.Length; i++)
                {
                    if (i >= numberOfMax - 1)
                    {
                        break;
                    }
                    tempValueArray[i + 1] = (string)regKey.GetValue(RecentSyncFilesKey[i]);
                }

                for (int i = 0; i < tempValueArray.Length; i++)
                {
                    regKey.SetValue(Convert.ToString(i), tempValueArray[i]);
                }
                regKey.Close();
                regKey = null;
            }
            catch
            {
            }
        }
  /// <summary>
  /// Uses the same push-to-front scheme as updateRecentSyncFileList, on the RecentBusinessFiles
  /// key.
  /// </summary>
  private void updateRecentBusinessFileList(string input)
        {
            int numberOfMax = 10;
            string[] tempValueArray = new string[numberOfMax];
            tempValueArray[0] = input;

            try
            {
                RegistryKey regKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\RecentBusinessFiles"));
                numberOfMax = Convert.ToInt32((string)regKey.GetValue("NumberOfFiles"));
                if (numberOfMax <= 0)
                {
                    numberOfMax = 10;
                }

                regKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\RecentBusinessFiles\\Files"));
                string[] RecentSyncFilesKey = regKey.GetValueNames();
                for (int i = 0; i < RecentSyncFilesKey.Length; i++)
                {
                    if (i >= numberOfMax - 1)
                    {
                        break;
                    }
                    tempValueArray[i + 1] = (string)regKey.GetValue(RecentSyncFilesKey[i]);
                }

                for (int i = 0; i < tempValueArray.Length; i++)
                {
                    regKey.SetValue(Convert.ToString(i), tempValueArray[i]);
                }
                regKey.Close();
                regKey = null;
            }
            catch
            {
            }
        }
        /// <summary>
        /// Uses the same push-to-front scheme as updateRecentSyncFileList, on the RecentBackupFiles
        /// key.
        /// </summary>
        private void updateRecentBackupFileList(string input)
        {
            int numberOfMax = 10;
            string[] tempValueArray = new string[numberOfMax];
            tempValueArray[0] = input;

            try
            {
                RegistryKey regKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\RecentBackupFiles"));
                numberOfMax = Convert.ToInt32((string)regKey.GetValue("NumberOfFiles"));
                if (numberOfMax <= 0)
                {
                    numberOfMax = 10;
                }

                regKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\RecentBackupFiles\\Files"));
                string[] RecentSyncFilesKey = regKey.GetValueNames();
                for (int i = 0; i < RecentSyncFilesKey.Length; i++)
                {
                    if (i >= numberOfMax - 1)
                    {
                        break;
                    }
                    tempValueArray[i + 1] = (string)regKey.GetValue(RecentSyncFilesKey[i]);
                }

                for (int i = 0; i < tempValueArray.Length; i++)
                {
                    regKey.SetValue(Convert.ToString(i), tempValueArray[i]);
                }
                regKey.Close();
                regKey = null;
            }
            catch
            {
            }
        }

        /// <summary>
        /// Stores one problem record per path under the key chosen by inProblemFileType. Any other
        /// type returns before writing. The value name is the current tick count, and the data is
        /// path, local time and status joined by character 2. Registry errors are logged and do not
        /// stop the status-221 step that follows.
        /// </summary>
        private void updateProblemFileList(string fullPath, string status, ProblemFilesType inProblemFileType)
        {
            try
            {
                RegistryKey ProblemFilesKey = null;
                if (inProblemFileType == ProblemFilesType.backup)
                {
                    ProblemFilesKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\ProblemFiles\\Backup"));
                }
                else if (inProblemFileType == ProblemFilesType.sync_scan_local)
                {
                    ProblemFilesKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\ProblemFiles\\Sync"));
                }
                else if (inProblemFileType == ProblemFilesType.sync_from_server)
                {
                    ProblemFilesKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\ProblemFiles\\SyncS"));
                }
                else
                {
                    return;
                }

                string insertFileName = DateTime.Now.Ticks.ToString();
                // DateTime.Now is turned into text with the current culture's format, so this
                // field's layout depends on the machine settings.
                string insertFileInfo = fullPath + Chr(2) + DateTime.Now + Chr(2) + status;

                string[] RecentSyncFilesKey = ProblemFilesKey.GetValueNames();
                if (RecentSyncFilesKey.Length != 0)
                {
                    // Removes every earlier record whose first field equals fullPath exactly,
                    // including case, so only the new record remains for that path. Entries with
                    // empty data or an empty name are left alone.
                    for (int i = 0; i <= RecentSyncFilesKey.Length - 1; i++)
                    {
                        string fileInfo = (string)ProblemFilesKey.GetValue(RecentSyncFilesKey[i]);
                        if ((fileInfo != "") && (RecentSyncFilesKey[i] != ""))
                        {
                            string fileInfoPath = (string)(fileInfo.Split(Chr(2))).GetValue(0);
                            if (fileInfoPath == fullPath)
                            {
                                ProblemFilesKey.DeleteValue(RecentSyncFilesKey[i]);
                            }
                        }
                    }
                }

                ProblemFilesKey.SetValue(insertFileName, insertFileInfo);
                ProblemFilesKey.Close();
                ProblemFilesKey = null;
            }
            catch (Exception e)
            {
                logger.debugLog("ERROR", "updateProblemFileList Error:" + e.Message);
            }

            try
            {
                // Only the exact status string "221" shows the bubble message built from
                // maxfilesize and sets the PC221 flag. Errors in this step are ignored.
                if (status == "221")
                {
                    string messageAfterReplace = "";
                    messageAfterReplace = MSG_Normal_CurrentPackage1.Replace("%value%", maxfilesize) + " MB";
                    messageAfterReplace += "/n";
                    messageAfterReplace += MSG_Normal_CurrentPackage2 + Chr(2) + Chr(2) + Chr(1);

                    RegistryKey brivetixSyncKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\"));
                    sendBubbleMessage(messageAfterReplace);
                    brivetixSyncKey.SetValue("PC221", "1");
                    brivetixSyncKey.Close();
                }
            }
            catch
            {
            }
        }

        /// <summary>
        /// Turns a character code into a char. This file uses it for the separator codes 1 and 2.
        /// </summary>
        char Chr(int i)
        {
            return Convert.ToChar(i);
        }
        
        /// <summary>
        /// Uses the same push-to-front scheme as updateRecentSyncFileList, but the default limit
        /// and the array size are both 5.
        /// </summary>
        private void updateRecentSyncBookmarkList(string input)
        {
            int numberOfMax = 5;
            string[] tempValueArray = new string[numberOfMax];
            tempValueArray[0] = input;

            try
            {
                RegistryKey regKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\RecentSyncBookmark"));
                numberOfMax = Convert.ToInt32((string)regKey.GetValue("NumberOfFiles"));
                if (numberOfMax <= 0)
                {
                    numberOfMax = 5;
                }

                regKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\RecentSyncBookmark\\Files"));
                string[] RecentSyncFilesKey = regKey.GetValueNames();
                for (int i = 0; i < RecentSyncFilesKey.Length; i++)
                {
                    if (i >= numberOfMax - 1)
                    {
                        break;
                    }
                    tempValueArray[i + 1] = (string)regKey.GetValue(RecentSyncFilesKey[i]);
                }

                for (int i = 0; i < tempValueArray.Length; i++)
                {
                    regKey.SetValue(Convert.ToString(i), tempValueArray[i]);
                }
                regKey.Close();
                regKey = null;
            }
            catch
            {
            }
        }

        /// <summary>
        /// Uses the same lookup as CheckBackupRule, on the BackupExcluRule key: the data of the
        /// first case-insensitive prefix match, or "".
        /// </summary>
        private string GetBackupExcluRule(string path)
        {
            string tmp = "";
     try
     {
         RegistryKey regKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\BackupExcluRule"));
         string[] backupRuleList = regKey.GetValueNames();
         for (int i = 0; i < backupRuleList.Length; i++)
         {
             if (path.ToLower().StartsWith(backupRuleList[i].ToLower()))
             {
                 tmp = (string)regKey.GetValue(backupRuleList[i]);
                 break;
             }
         }
         regKey.Close();
         regKey = null;
     }
     catch
     {
     }
            return tmp;
        }


        /// <summary>
        /// Unlike CheckBackupRules, this needs an exact, case-sensitive match between uploadPath
        /// and a value name. Prefixes and directories do not count.
        /// </summary>
        private bool CheckBackupExcluRule(string uploadPath)
        {
            string[] backupRuleList = readBackupExcluRule();

            for (int i = 0; i < backupRuleList.Length; i++)
     {
                if (uploadPath == backupRuleList[i])
                {
                    return true; // match
                }
            }
            return false;// unmatch
        }

        /// <summary>
        /// Splits the ExcludeFileType value on "|". A missing value gives a single empty entry.
        /// Example: ".tmp|.bak|" gives ".tmp", ".bak" and "", and isInExcludeList skips the empty
        /// entry.
        /// </summary>
        private string[] readExcludeFileType()
        {
            RegistryKey backupSettingKey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\BackupSetting"));
            string tmp = (string)backupSettingKey.GetValue("ExcludeFileType");
            if (tmp == null)
            {
                tmp = "";
            }
            backupSettingKey.Close();
            return tmp.Split('|');
        }

        /// <summary>
        /// Treats hidden ".tmp" or ".doc" files as temporary files. The path is lower-cased first,
        /// so ".TMP" also matches. Any exception, such as a path that is gone or cannot be read,
        /// returns true, so that path is excluded.
        /// </summary>
        private bool isOfficeTempFile(string path)
        {
            path = path.ToLower();
            try
            {
                    if ((File.GetAttributes(path) & FileAttributes.Hidden) == FileAttributes.Hidden)
                    {
                        if (Path.GetExtension(path) == ".tmp")
                        {
                            return true;
                        }
                        else if (Path.GetExtension(path) == ".doc")
                        {
                            return true;
                        }
                    }
                return false;
            }
            catch
            {
                return true;
            }
        }

        // [return value] :: True  : isInExcludeList
        //                :: False : not exclude
     private bool isInExcludeList(string path, bool isBackup)
        {
            try
            {
                // The path is lower-cased once here, and every comparison below lower-cases the
                // other side to match.
                path = path.ToLower();

                if (File.Exists(path))
                {
                    try
                    {
                        // Files with the System attribute are excluded. If the attributes cannot
                        // be read, the file is reported as not excluded, which is the opposite of
                        // the outer catch.
                        if ((File.GetAttributes(path) & FileAttributes.System) == FileAttributes.System)
                        {
                            return true;
                        }
                    }
                    catch
                    {
                        logger.debugLog("ERROR", "isInExcludeList: Unexpected Error.");

                        return false;
                    }

                    // Any file whose lower-cased path ends in "info.eeesync" is always excluded.
                    if (path.EndsWith("info.eeesync"))
                    {
                        return true;
                    }

                    // The excluded file types apply only when CheckBackupRule returns "0" for this
                    // path. An entry such as ".bak" then excludes "d:\a\report.bak" by plain
                    // suffix match.
                    if (CheckBackupRule((path)) == "0")
                    {
                        string[] excludeFileType = readExcludeFileType();
                        for (int i = 0; i < excludeFileType.Length; i++)
                        {
                            if (excludeFileType[i] != "")
                            {
                                if (path.EndsWith( excludeFileType[i].ToLower()))
                                {
                                    return true;
                                }
                            }
                        }
                    }
                }
                else
                {
                    // Paths that are not files are checked as directories. System directories are
                    // excluded.
                    DirectoryInfo info = new DirectoryInfo(path);
                    if ((info.Attributes & FileAttributes.System) == FileAttributes.System)
                    {
                        return true;
                    }
                }

                // Backup only: anything under the main sync folder, a special folder or a
                // backup-excluded folder is excluded. These are plain prefix matches, bounded by
                // the separately kept list counts.
                if (isBackup)
                {
                    if (path.StartsWith(mainSyncFolderPath.ToLower()))
                    {
                        return true;
                    }

                    for (int i = 0; i < specialFolderListCount; i++)
                    {
                        if (path.StartsWith(specialFolderLocalPathList[i].ToLower()))
                        {
                            return true;
                        }
                    }

                    for (int i = 0; i < backupExcludeFolderListCount; i++)
                    {
                        if (path.StartsWith(backupExcludeFolderLocalPathList[i].ToLower()))
                        {
                            return true;
                        }
                    }
                }

                // The temporary-file check runs for both files and directories, in both backup and
                // sync mode.
                if (isOfficeTempFile(path))
                {
                    return true;
                }

                return false;
            }
            catch (Exception e)
            {
                // Any unexpected error is logged and the path is treated as excluded.
                logger.debugLog("isInExcludeList Error:", e.Message);
                return true;
            }
        }

    }
}
