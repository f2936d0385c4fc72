using Microsoft.VisualBasic.FileIO;
using Microsoft.Win32;
using System;
using System.Data;
using System.Globalization;
using System.IO;
using System.Security.AccessControl;
using System.Text;
using System.Threading;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Schema;

namespace RalvoRio.Yostore
{
    partial class BulkProcess
    {
        /// <summary>
        /// Returns "0" after a pass over the files that SystemIODirectoryGetFiles returns for
        /// downloadPath; a missing downloadPath also yields "0". It returns "UFi Pass
        /// dropSyncFromServer" when a pending delete is dropped because dropSyncFromServer is set,
        /// or "UFi ERROR1:"/"UFi ERROR2:" plus the message when an exception escapes the per-file
        /// handlers. The last three stop the pass at the current file. fileNodes holds the server
        /// file entries compared against each local file, and a node may have its name text blanked
        /// when a local rename to it fails.
        /// </summary>
        public string downloadFolder_MoveFile(string downloadPath, ref XmlNodeList fileNodes, string inUserId)
        {
            string[] filesArray;
            try
            {
                if (System.IO.Directory.Exists(downloadPath))
                {
                    // The "*.*" pattern requests every file name; excluded paths are filtered out
                    // just below.
                    filesArray = SystemIODirectoryGetFiles(downloadPath, "*.*");

                    foreach (string eachFile in filesArray)
                    {
                        // Files accepted by isInExcludeList get no matching, rename, metadata copy
                        // or delete at all.
                        if (!isInExcludeList(eachFile, false))
                        {

                            // no file in server
                            bool isFile = false;
                            // isFile means some server node has this local file's name; isFileName
                            // means some node carries this file's mirrored FILE_ID. After the scan
                            // the pair selects the outcome: id only gives a rename, neither gives
                            // the delete check, and a name match gives either the metadata copy or
                            // nothing.
                            bool isFileName = false;
                            // An empty FILE_ID is what sends a same-named file into the metadata
                            // copy block below.
                            string fileId = getMirrorValue("FILE_ID", eachFile);
                            string rawFileName = "";
                            XmlNode currentMoveFileNode = null;

                            //we want check if the file exist in server
                            for (int fileCount = 0; fileCount <= fileNodes.Count - 1; fileCount++)
                            {
                                // Only PathTooLongException is handled per node; a node without an
                                // id or rawfilename child makes Item(0) return null, and the
                                // resulting NullReferenceException ends the whole pass through the
                                // outer handler with "UFi ERROR2:".
                                try
                                {
                                    // The name test runs before the id test, and isFile stays set
                                    // for the rest of the scan. If one node matches both name and
                                    // id, rawFileName is never recorded and no rename happens; if
                                    // an id-only node came first, a later name match still sets
                                    // isFile and cancels the rename.
                                    if (fileNodes.Item(fileCount).SelectNodes("rawfilename").Item(0).InnerText == System.IO.Path.GetFileName(eachFile))
                                    {
                                        isFile = true; // file not move orig place
                                    }

                                    if (fileNodes.Item(fileCount).SelectNodes("id").Item(0).InnerText == fileId)
                                    {

                                        if (!(isFile))
                                        {
                                            // A node supplies the target name only when its id
                                            // matches while no name match has been seen yet. The
                                            // node is kept so that its name can be blanked if the
                                            // local rename fails.
                                            rawFileName = fileNodes.Item(fileCount).SelectNodes("rawfilename").Item(0).InnerText; // local pc file name but in server it was move other place
                                            currentMoveFileNode = fileNodes.Item(fileCount);
                                        }
                                        // isFileName is set on an id match even when isFile is
                                        // already true, which lets the combined check below end
                                        // the scan.
                                        isFileName = true;
                                    }


                                    // if isFile=true Download the file in another pc and then download to this pc
                                    if (isFile == true && fileId == "")
                                    {
                                        // Reached at the first node at or after a name match while
                                        // the local file has no mirrored id. The local file is
                                        // then linked to that server entry by adopting its id. The
                                        // block always ends with break, so at most one node is
                                        // used per file.
                                        string nowFileId = fileNodes.Item(fileCount).SelectNodes("id").Item(0).InnerText;

                                        // Defaults used when the node lacks usable data: time 0,
                                        // size 0 and no machine name.
                                        uint unixModifyedTime = 0;
                                        long fileSize = 0;
                                        string lastModifyMachine = "";

                                        // Occur possible:file and floder synchronizing at the same time (eg:uploader upload the floder ,and this time user download file to local at the same path)
                                        // if(isFile==true && fileId=="")then it's occur (archive at other pc and moving to this pc)
                                        if (fileNodes.Item(fileCount).SelectNodes("attribute") != null)
                                        {
                                            // Size is parsed before the time, so if only the time
                                            // fails, the size keeps its parsed value and the time
                                            // falls back to 0. A missing machine name leaves
                                            // lastModifyMachine empty without touching the other
                                            // two.
                                            try
                                            {
                                                XmlNodeList childAttrNodes = fileNodes.Item(fileCount).SelectNodes("attribute");
                                                fileSize = Convert.ToInt64(fileNodes.Item(fileCount).SelectNodes("size").Item(0).InnerText);
                                                unixModifyedTime = System.Convert.ToUInt32(fileNodes.Item(fileCount).SelectNodes("lastmodifiedtime").Item(0).InnerText);

                                                try
                                                {
                                                    lastModifyMachine = childAttrNodes.Item(0).SelectNodes("x-machinename").Item(0).InnerText;
                                                }
                                                catch { ;}
                                            }
                                            catch
                                            {
                                                unixModifyedTime = 0;
                                            }
                                        }

                                        // archive at other pc and moving to this pc
                                        logger.debugLog("INFO", "copy server info into local mirror");
                                        // The four setMirrorValue results and the
                                        // changePresentation result are kept apart so the check
                                        // below can see whether every one of them came back empty,
                                        // which is treated as success.
                                        string resultTmp1 = "";
                                        string resultTmp2 = "";
                                        string resultTmp3 = "";
                                        string resultTmp4 = "";
                                        string resultTmp5 = "";
                                        // The server's modified time, id and device name are
                                        // written into this path's mirror entry, along with the
                                        // current local time as formatted by Convert.ToString.
                                        resultTmp1 = setMirrorValue("FILE_MODIFIEDTIME", eachFile, Convert.ToString(unixModifyedTime));
                                        resultTmp2 = setMirrorValue("FILE_ID", eachFile, nowFileId);
                                        resultTmp3 = setMirrorValue("FILE_LASTPROCESSINGTIME", eachFile, Convert.ToString(System.DateTime.Now));
                                        resultTmp4 = setMirrorValue("FILE_DEVICE", eachFile, lastModifyMachine);
                                        System.IO.FileInfo fileInfo = new System.IO.FileInfo(eachFile);
                                        // Presentation is "1" only when the local file matches the
                                        // server entry exactly: its UTC write time, in seconds
                                        // since unix_start_time, equals lastmodifiedtime and the
                                        // sizes agree. Example: server size 2048 and
                                        // lastmodifiedtime 1000. A 2048-byte file written exactly
                                        // 1000 s after unix_start_time gives "1". One written
                                        // 1000.5 s after gives "0", because TotalSeconds keeps the
                                        // fraction and the comparison is exact.
                                        if (((fileInfo.LastWriteTimeUtc - unix_start_time).TotalSeconds == unixModifyedTime) && (fileInfo.Length == fileSize))
                                        {
                                            resultTmp5 = changePresentation(eachFile, "1", false, true);
                                        }
                                        else
                                        {
                                            resultTmp5 = changePresentation(eachFile, "0", false, true);
                                        }

                                        // When a result is not empty, it is acted on only if its
                                        // text contains "PathTooLongException", by listing the
                                        // file as a problem with code "-30". Other non-empty
                                        // results are not logged here.
                                        if (resultTmp1 == "" && resultTmp2 == "" && resultTmp3 == "" && resultTmp4 == "" && resultTmp5 == "")
                                        {
                                            logger.debugLog("INFO", "change local mirror info ok!");
                                        }
                                        else
                                        {
                                            if (((resultTmp1 + resultTmp2 + resultTmp3 + resultTmp4 + resultTmp5).IndexOf("PathTooLongException")) >= 0)
                                            {
                                                logger.debugLog("ERROR", "downloadFolder: upload file Error! PathTooLongException !" + eachFile);
                                                updateProblemFileList(eachFile, "-30", ProblemFilesType.sync_from_server);
                                            }
                                        }
                                        // With isFile true, neither the rename branch nor the
                                        // delete branch after the loop can run for this file.
                                        break;
                                    }

                                    // Both a name match and an id match have been seen, so nothing
                                    // later can change the outcome. With a name match alone and a
                                    // non-empty FILE_ID the scan goes on, so a later node can
                                    // still set isFileName.
                                    if (isFileName & isFile)
                                    {
                                        break;
                                    }
                                }
                                catch (PathTooLongException ex)
                                {
                                    // A too-long path while comparing or copying one node is
                                    // recorded against the file, and the scan moves on to the next
                                    // node instead of aborting the pass.
                                    logger.debugLog("ERROR", ex.Message);
                                    logger.debugLog("ERROR", "downloadFolder: upload file Error! PathTooLongException !" + eachFile);
                                    updateProblemFileList(eachFile, "-30", ProblemFilesType.sync_from_server);
                                }
                            }

                            // file exist,move to other pc or changed name
                            if ((!isFile) & isFileName)
                            {
                                // Id match without a name match means the server keeps the same
                                // entry under another name. The local file is moved to rawFileName
                                // in the directory given by SystemIODirectoryGetName. File.Move
                                // throws if a file with that name already exists there.
                                try
                                {
                                    // server has the file and it move to other place or change name
                                    string checkfolderPath = SystemIODirectoryGetName(eachFile);
                                    
                                    System.IO.File.Move(eachFile, checkfolderPath + @"\" + rawFileName);
                                }
                                catch (PathTooLongException ex)
                                {
                                    logger.debugLog("ERROR", ex.Message);
                                    logger.debugLog("ERROR", "downloadFolder: upload file move file Error! PathTooLongException !" + eachFile);
                                    updateProblemFileList(eachFile, "-30", ProblemFilesType.sync_from_server);
                                }
                                catch
                                {
                                    // in local pc,we did not had this file but is server had now path for move file,but we did not update info
                                    Console.WriteLine("TRY TO Rename Fail: Mark Dirty (" + eachFile + @"==>\" + rawFileName + ")");
                                    // Any other failure, such as a taken name, a file in use or
                                    // denied access, blanks the server name on the kept node: the
                                    // display element if the node has one, otherwise rawfilename.
                                    // currentMoveFileNode is never null here, because isFileName
                                    // was set while isFile was still false, and that same step
                                    // stored the node. The node belongs to the caller's list, so
                                    // later readers of fileNodes see the blank name.
                                    if (currentMoveFileNode.SelectNodes("display").Count == 0)
                                    {
                                        currentMoveFileNode.SelectNodes("rawfilename").Item(0).InnerText = "";
                                    }
                                    else
                                    {
                                        currentMoveFileNode.SelectNodes("display").Item(0).InnerText = "";
                                    }
                                }
                            }

                            // No server node has this file's name or its mirrored id. Only a file
                            // that is unchanged since the mirror last recorded it is considered
                            // for deletion; a file whose write time differs is left alone by this
                            // method.
                            if (!isFile && !(isFileName))
                            {
                                // 2010-10 update for better performance
                                System.IO.FileInfo fileInfo = new System.IO.FileInfo(eachFile);
                                ulong now_unix_time = 0;
                                // Convert.ToUInt64 rounds the seconds to the nearest whole number,
                                // so 1000.6 s becomes 1001. Unlike the exact test in the metadata
                                // copy block, a fractional write time can therefore still match
                                // the stored value.
                                now_unix_time = Convert.ToUInt64((fileInfo.LastWriteTimeUtc - unix_start_time).TotalSeconds);
                                ulong mirror_unix_time = 0;
                                try
                                {
                                    // A missing or non-numeric FILE_MODIFIEDTIME becomes 0, so
                                    // such a file reaches the delete check only if its write time
                                    // rounds to 0 seconds after unix_start_time.
                                    mirror_unix_time = Convert.ToUInt64(getMirrorValue("FILE_MODIFIEDTIME", eachFile));
                                }
                                catch
                                {
                                    mirror_unix_time = 0;
                                }

                                // 2011-03
                                String syncDirection = getMirrorValue("FILE_NOTSYNC", eachFile);

                                // no change  'for faster the performance
                                if (now_unix_time == mirror_unix_time)
                                {

                                    //  no file in sever,file not change and sync form server or backup mirror value to server
                                    //  we want to check if file does not exist in server,delete this file in local,else download the file
                                    // if not backup file,we also doing some action(default false ,if true delete ready to backup file)

                                    try
                                    {
                                        // A FILE_NOTSYNC value of "DO_NOT_SYNC_THIS_FILE" keeps
                                        // the file out of the delete check; any other value,
                                        // including empty, lets it continue.
                                        if (!(syncDirection == "DO_NOT_SYNC_THIS_FILE"))
                                        {
                                            // download new file
                                            if (checkIfFileOrFolderInCloud("0", fileId, false, getMirrorValue("FOLDER_ID", SystemIODirectoryGetName(eachFile)), inUserId) == 2)
                                            {
                                                //another user's file do not need check Sync to server file action
                                                logger.debugLog("INFO", "server has no this file, and local file not changed:" + eachFile);  // here we call this procedure is test from server move folder to outbox and then deleted in server completely
                                                // checkIfFileOrFolderInCloud was called with type
                                                // "0", this file's id and the parent directory's
                                                // mirrored FOLDER_ID, and it returned 2, which this
                                                // method treats as the server lacking the file.
                                                // dropDeleteProcess is raised before the
                                                // dropSyncFromServer test and lowered on the early
                                                // return, after the delete attempt, and in the
                                                // generic catch below.
                                                dropDeleteProcess = true;// we want to do this step for folder move action successful
                                                if (dropSyncFromServer)
                                                {
                                                    dropDeleteProcess = false;
                                                    // This ends the whole pass: the current file is not
                                                    // deleted, and no file after it is examined.
                                                    return "UFi Pass dropSyncFromServer";
                                                }
                                                // delete local
                                                try
                                                {
                                                    // The path and time are set just before the delete,
                                                    // and the path is emptied right after it whether or
                                                    // not the delete worked, so they name the file only
                                                    // while the delete is under way.
                                                    nowLocalDeletePath = eachFile;
                                                    nowLocalDeleteTime = DateTime.Now;
                                                    logger.debugLog("INFO", "delete local file:" + eachFile);
                                                    // The file goes to the Recycle Bin and only error
                                                    // dialogs are shown. Any exception is swallowed, and
                                                    // success is judged afterwards by whether the file
                                                    // still exists.
                                                    FileSystem.DeleteFile(eachFile, UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin);
                                                    logger.debugLog("INFO", "delete local file OK:" + eachFile);
                                                }
                                                catch
                                                {
                                                }
                                                nowLocalDeletePath = "";
                                                System.Threading.Thread.Sleep(100);
                                                //old way do check is Directory because delete file may do some thing taken forever
                                                dropDeleteProcess = false;
                                                // After the 100 ms wait, the file system decides the
                                                // result. If the path is gone, history is recorded
                                                // and the mirror entry is emptied; if it still
                                                // exists, only an error is logged and the mirror
                                                // stays as it was.
                                                if (!System.IO.File.Exists(eachFile))
                                                {
                                                    logger.debugLog("INFO", "delete local file ok:" + eachFile);
                                                    logger.addHistory("delete:" + eachFile, "OK", false);
                                                    // 2010-10 need to clear mirror info
                                                    string resultTmp1 = "";
                                                    string resultTmp2 = "";
                                                    string resultTmp3 = "";
                                                    string resultTmp4 = "";
                                                    string resultTmp5 = "";
                                                    string resultTmp6 = "";
                                                    string resultTmp7 = "";
                                                    string resultTmp8 = "";
                                                    // Eight mirror values are emptied for this path: id,
                                                    // presentation, modified time, both stat values,
                                                    // device, processing time and head version.
                                                    resultTmp1 = setMirrorValue("FILE_ID", eachFile, "");
                                                    resultTmp2 = setMirrorValue("PRESENTATION", eachFile, "");
                                                    resultTmp3 = setMirrorValue("FILE_MODIFIEDTIME", eachFile, "");
                                                    resultTmp4 = setMirrorValue("FILE_STAT", eachFile, "");
                                                    resultTmp5 = setMirrorValue("FILE_STAT2", eachFile, "");
                                                    resultTmp6 = setMirrorValue("FILE_DEVICE", eachFile, "");
                                                    resultTmp7 = setMirrorValue("FILE_LASTPROCESSINGTIME", eachFile, "");
                                                    resultTmp8 = setMirrorValue("FILE_HEADVERSION", eachFile, "");

                                                    // Same result handling as the metadata copy block:
                                                    // only a failure whose text mentions
                                                    // PathTooLongException is acted on, with problem
                                                    // code "-30".
                                                    if (!((resultTmp1 == "") && (resultTmp2 == "") && (resultTmp3 == "") && (resultTmp4 == "") && (resultTmp5 == "") && (resultTmp6 == "") && (resultTmp7 == "") && (resultTmp8 == "")))
                                                    {
                                                        if (((resultTmp1 + resultTmp2 + resultTmp3 + resultTmp4 + resultTmp5 + resultTmp6 + resultTmp7 + resultTmp8).IndexOf("PathTooLongException")) >= 0)
                                                        {
                                                            logger.debugLog("ERROR", "downloadFolder: delete local file setMirrorValue Error! PathTooLongException !" + eachFile);
                                                            updateProblemFileList(eachFile, "-30", ProblemFilesType.sync_from_server);
                                                        }
                                                    }
                                                }
                                                else
                                                {
                                                    logger.debugLog("ERROR", "delete local file fail:" + eachFile);
                                                }
                                            }
                                            else
                                            {
                                                // Any result other than 2 leaves the local file and
                                                // its mirror entry in place.
                                                logger.debugLog("INFO", "server did have the file after folderbrowse");
                                            }

                                        }

                                    }
                                    catch (PathTooLongException ex)
                                    {
                                        // A too-long path anywhere in the delete check lists the
                                        // file as a problem with code "-30", and the loop goes on
                                        // to the next file.
                                        logger.debugLog("ERROR", ex.Message);
                                        logger.debugLog("ERROR", "downloadFolder: delete local file Error! PathTooLongException !" + eachFile);
                                        updateProblemFileList(eachFile, "-30", ProblemFilesType.sync_from_server);
                                    }
                                    catch
                                    {
                                        // Any other exception in the delete check lowers
                                        // dropDeleteProcess and moves on to the next file.
                                        dropDeleteProcess = false;
                                    }

                                }



                            }

                        }
                    }
                }

            }
            catch (PathTooLongException ex)
            {
                // An exception that escapes the per-file handlers ends the pass; a too-long path
                // also lists downloadPath itself as a problem with code "-30".
                logger.debugLog("ERROR", ex.Message);
                logger.debugLog("ERROR", "downloadFolder_UploadFile: upload file Error! PathTooLongException !");
                updateProblemFileList(downloadPath, "-30", ProblemFilesType.sync_from_server);
                return "UFi ERROR1:" + ex.Message;
            }
            catch (Exception ex)
            {
                logger.debugLog("ERROR", "downloadFolder_UploadFile: upload file Error." + ex.Message);
                return "UFi ERROR2:" + ex.Message;
            }
            filesArray = null;
            return "0";

        }


        /// <summary>
        /// Folder counterpart of downloadFolder_MoveFile for the entries from
        /// SystemIODirectoryGetDirectories. A server node with this folder's mirrored FOLDER_ID and
        /// a different rawfoldername causes a local rename, and the matching mirror folder is moved
        /// with it. An unmatched folder is deleted only if it still has a FOLDER_ID, its
        /// PRESENTATION is "1" and checkIfFileOrFolderInCloud reports 2. Returns "0", "UFo Pass
        /// dropSyncFromServer", or "UFo ERROR1:"/"UFo ERROR2:" plus the message; no server metadata
        /// is copied for a same-named folder.
        /// </summary>
        public string downloadFolder_MoveFolder(string downloadPath, ref XmlNodeList folderNodes, string inUserId)
        {

            string[] folderArray;
            try
            {
                if (System.IO.Directory.Exists(downloadPath))
                {
                    folderArray = SystemIODirectoryGetDirectories(downloadPath, "*");
                    // Each local folder is compared with the server nodes in order, until a rename
                    // target or a live same-named node is found.
                    for (int folderCount1 = 0; folderCount1 < folderArray.Length; folderCount1++)
                    {
                        if (!(isInExcludeList(folderArray[folderCount1], false)))
                        {

                            // no file in server
                            bool isFolder = false;
                            bool isFolderName = false;
                            // key1 is the server folder id mirrored for this local path; it is
                            // used again for the cloud check further down.
                            string key1 = getMirrorValue("FOLDER_ID", folderArray[folderCount1]);
                            string rawFolderName = "";
                            XmlNode currentMoveFolderNode = null;
                            for (int folderCount = 0; folderCount <= folderNodes.Count - 1; folderCount++)
                            {
                                string serverFolderName = "";
                                string logMsg = "";
                                // Every server node must have rawfoldername and id children. A
                                // missing one throws NullReferenceException, which is not caught
                                // in this loop and ends the pass with "UFo ERROR2:".
                                serverFolderName = folderNodes.Item(folderCount).SelectNodes("rawfoldername").Item(0).InnerText;
                                logMsg = "downloadFolder_MoveFolder newAPI:" + folderNodes.Item(folderCount).SelectNodes("rawfoldername").Item(0).InnerText + " ==> " + serverFolderName;
                                // An id match with a different name wins at once and stops the
                                // scan; the & evaluates both comparisons. Example: local folder
                                // Reports has mirrored id 42, and a node has id 42 and
                                // rawfoldername Archive, so the folder is renamed to Archive. An
                                // id match with the same name falls to the else branch and counts
                                // as a name match.
                                if (folderNodes.Item(folderCount).SelectNodes("id").Item(0).InnerText == key1 & serverFolderName != System.IO.Path.GetFileName(folderArray[folderCount1]))
                                {
                                    logger.debugLog("INFO", logMsg);
                                    isFolderName = true;
                                    rawFolderName = serverFolderName;
                                    currentMoveFolderNode = folderNodes.Item(folderCount);
                                    break;
                                }
                                else
                                {
                                    // A same-named node counts as the live folder unless its
                                    // isorigdeleted text is "1". A node without that element keeps
                                    // isFolder true, because the failed lookup is swallowed. A
                                    // same-named but deleted node leaves isFolder false and the
                                    // scan goes on, so a later node can still match.
                                    if (serverFolderName == System.IO.Path.GetFileName(folderArray[folderCount1]))
                                    {
                                        isFolder = true;
                                        try
                                        {
                                            if (folderNodes.Item(folderCount).SelectNodes("isorigdeleted").Item(0).InnerText == "1")
                                            {
                                                isFolder = false;
                                            }
                                        }
                                        catch { }
                                        if (isFolder)
                                            break;
                                    }
                                }
                            }
                            if (isFolderName)
                            {
                                try
                                {
                                    // server has the folder and it move to other place or change name
                                    string checkfolderPath = SystemIODirectoryGetName(folderArray[folderCount1]);
                                    // nowServerMovePath and its time are set to the target before
                                    // the move; this method does not clear them afterwards.
                                    nowServerMovePath = checkfolderPath + @"\" + rawFolderName;
                                    nowServerMovePathTime = DateTime.Now;
                                    logger.debugLog("INFO", "downloadFolder_MoveFolder nowServerMovePath:" + nowServerMovePath);
                                    // The local folder is moved first, then the mirror folder is
                                    // moved from GetMirrorFolder of the old path to
                                    // GetMirrorFolder of the new path. Any exception from either
                                    // move, other than a too-long path, goes to the generic
                                    // handler below.
                                    System.IO.Directory.Move(folderArray[folderCount1], checkfolderPath + @"\" + rawFolderName);
                                    string fromPath = GetMirrorFolder(folderArray[folderCount1]);
                                    string toPath = GetMirrorFolder(checkfolderPath + @"\" + rawFolderName);
                                    logger.debugLog("INFO", $"Move {fromPath} to {toPath}");
                                    
                                    System.IO.Directory.Move(fromPath, toPath);               
                                }
                                catch (PathTooLongException ex)
                                {
                                    logger.debugLog("ERROR", ex.Message);
                                    logger.debugLog("ERROR", "downloadFolder: upload folder move folder Error! PathTooLongException !" + folderArray[folderCount1]);
                                    updateProblemFileList(folderArray[folderCount1], "-30", ProblemFilesType.sync_from_server);
                                }
                                catch
                                {
                                    // in local pc,we did not had this file but is server had now path for move file,but we did not update info
                                    Console.WriteLine("TRY TO Rename Fail: Mark Dirty (" + folderArray[folderCount1] + @"==>\" + rawFolderName + ")");
                                    // Same fallback as for files: the kept node's display text is
                                    // blanked, or its rawfoldername when it has no display
                                    // element. currentMoveFolderNode is never null here, because
                                    // isFolderName is only set together with it.
                                    if (currentMoveFolderNode.SelectNodes("display").Count == 0)
                                    {
                                        currentMoveFolderNode.SelectNodes("rawfoldername").Item(0).InnerText = "";
                                    }
                                    else
                                    {
                                        currentMoveFolderNode.SelectNodes("display").Item(0).InnerText = "";
                                    }
                                }
                            }

                            // There is no live same-named node and no id-only rename. Deletion is
                            // considered only if the folder still has a mirrored FOLDER_ID and its
                            // PRESENTATION is "1"; any other folder is left untouched.
                            if (!isFolder && !(isFolderName))
                            {

                                // 2010 - 11
                                try
                                {

                                    if (getMirrorValue("FOLDER_ID", folderArray[folderCount1]) != "")
                                    {
                                        if (getMirrorValue("PRESENTATION", folderArray[folderCount1]) == "1")
                                        {

                                            //another user's file do not need check Sync to server file action
                                            if (checkIfFileOrFolderInCloud("1", key1, false, getMirrorValue("FOLDER_ID", SystemIODirectoryGetName(folderArray[folderCount1])), inUserId) == 2)
                                            {
                                                try
                                                {

                                                    logger.debugLog("INFO", "server has no this folder:" + folderArray[folderCount1]);  // here we call this procedure is test from server move folder to outbox and then deleted in server completely
                                                    // Same delete sequence as for files:
                                                    // dropDeleteProcess is raised, and
                                                    // dropSyncFromServer ends the pass with "UFo Pass
                                                    // dropSyncFromServer". Otherwise nowLocalDeletePath
                                                    // is set only around a Recycle Bin delete whose
                                                    // exceptions are swallowed.
                                                    dropDeleteProcess = true; // we want to do this step for folder move action successful
                                                    if (dropSyncFromServer)
                                                    {
                                                        dropDeleteProcess = false;
                                                        return "UFo Pass dropSyncFromServer";
                                                    }
                                                    // delete local
                                                    try
                                                    {
                                                        nowLocalDeletePath = folderArray[folderCount1];
                                                        nowLocalDeleteTime = DateTime.Now;
                                                        logger.debugLog("INFO", "delete local folder:" + folderArray[folderCount1]);
                                                        // DeleteDirectory removes the folder together with
                                                        // its contents; after the 100 ms wait,
                                                        // Directory.Exists decides whether the delete
                                                        // worked.
                                                        FileSystem.DeleteDirectory(folderArray[folderCount1], UIOption.OnlyErrorDialogs, RecycleOption.SendToRecycleBin);
                                                        logger.debugLog("INFO", "delete local folder OK:" + folderArray[folderCount1]);
                                                    }
                                                    catch
                                                    {
                                                    }
                                                    nowLocalDeletePath = "";
                                                    System.Threading.Thread.Sleep(100);
                                                    //old way do check is Directory because delete folder may do some thing taken forever
                                                    dropDeleteProcess = false;
                                                    if (!System.IO.Directory.Exists(folderArray[folderCount1]))
                                                    {
                                                        logger.debugLog("INFO", "delete folder:" + folderArray[folderCount1] + " OK");
                                                        logger.addHistory("delete folder:" + folderArray[folderCount1], "OK", false);
                                                        // update mirror
                                                        string resultTmp1 = "";
                                                        string resultTmp2 = "";
                                                        // Only FOLDER_ID and PRESENTATION are emptied for a
                                                        // folder. removeMirrorFolder is then called for the
                                                        // deleted path, even if those two writes reported
                                                        // errors.
                                                        resultTmp1 = setMirrorValue("FOLDER_ID", folderArray[folderCount1], "");
                                                        resultTmp2 = setMirrorValue("PRESENTATION", folderArray[folderCount1], "");
                                                        if (!((resultTmp1 == "") && (resultTmp2 == "")))
                                                        {
                                                            if (((resultTmp1 + resultTmp2).IndexOf("PathTooLongException")) >= 0)
                                                            {
                                                                logger.debugLog("ERROR", "downloadFolder: upload folder delete folder Error! PathTooLongException !" + folderArray[folderCount1]);
                                                                updateProblemFileList(folderArray[folderCount1], "-30", ProblemFilesType.sync_from_server);
                                                            }
                                                        }
                                                        removeMirrorFolder(folderArray[folderCount1]);

                                                    }
                                                    else
                                                    {
                                                        logger.debugLog("ERROR", "delete folder fail:" + folderArray[folderCount1] + " OK");
                                                    }
                                                }
                                                catch (PathTooLongException ex)
                                                {

                                                    // A too-long path here lists the folder as a problem
                                                    // with code "-30", and the loop goes on to the next
                                                    // folder.
                                                    logger.debugLog("ERROR", ex.Message);

                                                    logger.debugLog("ERROR", "downloadFolder: upload folder delete folder Error! PathTooLongException !" + folderArray[folderCount1]);
                                                    updateProblemFileList(folderArray[folderCount1], "-30", ProblemFilesType.sync_from_server);
                                                }
                                            }
                                            else
                                            {
                                                logger.debugLog("INFO", "server did have the folder after folderbrowse");
                                            }
                                        }
                                    }



                                }
                                catch
                                {
                                    // Any other failure in this branch, including one from
                                    // getMirrorValue or the cloud check, lowers dropDeleteProcess
                                    // and moves on to the next folder.
                                    dropDeleteProcess = false;
                                }
                            }

                        }
                    }
                }

            }


            catch (PathTooLongException ex)
            {
                // Same outer handling as the file pass, with the UFo prefix and downloadPath
                // listed as the problem path.
                logger.debugLog("ERROR", ex.Message);
                logger.debugLog("ERROR", "downloadFolder_UploadFolder: upload folder Error! PathTooLongException !");
                updateProblemFileList(downloadPath, "-30", ProblemFilesType.sync_from_server);
                return "UFo ERROR1:" + ex.Message;
            }
            catch (Exception ex)
            {
                logger.debugLog("ERROR", "downloadFolder_UploadFolder: upload folder Error." + ex.Message);
                return "UFo ERROR2:" + ex.Message;
            }
            folderArray = null;
            return "0";

        }

        /// <summary>
        /// Returns "" when the key is blank, when PCFolderID is empty or "NOT_EXIST", or when any
        /// exception occurs. Directory.Move rejects an empty path, so in downloadFolder_MoveFolder
        /// an empty result shows up as an exception in its generic catch.
        /// </summary>
        private string GetMirrorFolder(string key)
        {
            // Input:original folder path
            // Output:mirror folder path
            // A long key is shortened by replacing its prefix with a CRC32 checksum value
            key = key.Replace(@"\\", @"\");
            // Doubled backslashes are collapsed before one trailing backslash is removed, so
            // "C:\Data\\Docs\" and "C:\Data\Docs" give the same key.
            if (key.EndsWith(@"\"))
            {
                key = key.Substring(0,key.Length - 1);
            }
            string rt = "";

            if (string.IsNullOrEmpty(key.Trim()))
            {
                logger.debugLog("INFO", $"GetMirrorFolder error: key null");
                return "";
            }

            try
            {
                // Colons are dropped, so the drive letter becomes an ordinary first segment.
                // Example: "C:\Data\Docs" becomes "C\Data\Docs", and with mirrorFolderPath M the
                // result is "M\C\Data\Docs".
                string replaceKey = key.Replace(":", "");

                if (replaceKey.Length > MaxReplaceKeyLength)
                {
                    // For a key longer than MaxReplaceKeyLength, the first ReplaceKeyPreFixLength
                    // characters are lowercased with MirrorReplaceKeyDeCulture, encoded as UTF-16
                    // by Encoding.Unicode and checksummed. The checksum's string form plus "_"
                    // then replaces them, and the rest keeps its case. Paths that differ only in
                    // the case of that prefix therefore map to the same mirror folder.
                    replaceKey = System.Convert.ToString(Obsaza.Utility.CRC32.CalcCRC32Byte(Encoding.Unicode.GetBytes(replaceKey.Substring(0, ReplaceKeyPreFixLength).ToLower(MirrorReplaceKeyDeCulture)))) + "_" + replaceKey.Substring(ReplaceKeyPreFixLength);
                }

                // PCFolderID is checked only after the key is built; if it is empty or
                // "NOT_EXIST", no mirror path is returned even for a valid key.
                if (PCFolderID == "" || PCFolderID == "NOT_EXIST")
                {
                    return "";
                }

                // The result is mirrorFolderPath, a backslash and the rewritten key; nothing
                // checks that this folder exists.
                rt = mirrorFolderPath + @"\" + replaceKey;
            }
            catch (PathTooLongException ex)
            {
                logger.debugLog("ERROR", "GetMirrorFolder PathTooLongException Error:" + ex.Message);
                return "";
            }
            catch (Exception ex)
            {
                logger.debugLog("ERROR", "GetMirrorFolder Error:" + ex.Message);
                return "";
            }
            return rt;
        }

        /// <summary>
        /// Asks the server to rename the item with id currentID to name. Returns "0" on status 0,
        /// "218" on status 218, "999" on any other response, and "" when nothing is sent: no token,
        /// or a FOLDER rename of the main sync folder. Any type other than "FOLDER" goes to the
        /// file endpoint.
        /// </summary>
        public string renameFolderFile(string type, string name, string currentID, bool isBackup, string inUserId)
        {
            if (tokenString == "")
            {
                return "";
            }

            if (etagString == "")
            {
                // The "system.new" replacement stays in the shared etagString field and is sent by
                // later requests too.
                etagString = "system.new";  // rename all don't care xml level security
            }

            // Check not allow to change mainSyncFolder
            // Reason: When move backup folder to sync folder,then delete old folder,but the new folder cannot be syned to server
            //         get other error folder and this folder will be delete that cause data loss.in this case we do not move folder to mainsyncfolder
            //         deny change mainsync folder
            if (type == "FOLDER")
            {
                // Both ids are trimmed before the comparison, so " 12 " matches "12". Refusing
                // here returns "" rather than a status code.
                if (currentID.Trim() == mainSyncFolderID.Trim())
                {
                    return "";
                }
            }

            string CS;
            if (isBackup)
            {
                // computerseq is added only for backup renames; isBackup is also passed on to
                // postData.
                CS = "<computerseq>" + ComputerSeq + "</computerseq>";
            }
            else
            {
                CS = "";
            }


            string data;
            string result;
            // A null or empty inUserId, or one equal to userID, sends the request as the current
            // user. Any other id goes into userid with isgroupaware 1, and postData gets an extra
            // true argument.
            if (string.IsNullOrEmpty(inUserId) || inUserId == userID)
            {
                // Only the display name is encoded with SimpleBase64; token, scrip, user id and
                // item id go into the XML as they are.
                data = "<rename><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><userid>" + userID + "</userid>" + CS + "<id>" + currentID + "</id><display>" + Obsaza.Utility.SimpleBase64.Encode(name) + "</display><isencrypted>0</isencrypted><issharing>0</issharing></rename>";
                if (type == "FOLDER")
                {
                    result = postData(SURL1.infoRelayURL + "/folder/rename/", data, isBackup);
                }
                else
                {
                    result = postData(SURL1.infoRelayURL + "/file/rename/", data, isBackup);
                }
            }
            else
            {
                data = "<rename><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><userid>" + inUserId + "</userid>" + CS + "<id>" + currentID + "</id><display>" + Obsaza.Utility.SimpleBase64.Encode(name) + "</display><isencrypted>0</isencrypted><issharing>0</issharing><isgroupaware>1</isgroupaware></rename>";
                if (type == "FOLDER")
                {
                    result = postData(SURL1.infoRelayURL + "/folder/rename/", data, isBackup, true);
                }
                else
                {
                    result = postData(SURL1.infoRelayURL + "/file/rename/", data, isBackup, true);
                }
            }

            // The status is found by substring search on the raw response, in this order, so a
            // response that contains "<status>0</status>" anywhere yields "0" before 218 is looked
            // at.
            if (result.IndexOf("<status>0</status>") != -1)
            {
                return "0";
            }
            if (result.IndexOf("<status>218</status>") != -1)
            {
                //'duplicate name
                return "218";
            }
            return "999";
            // 0:sucess,218:debplicate name /  <result><status>218</status></result>
        }

        /// <summary>
        /// Returns true when path contains any of the nine characters \ / : * ? " &lt; &gt; |,
        /// which Windows does not allow in file names; an empty string returns false. A full path
        /// with a backslash always returns true.
        /// </summary>
        private bool ifContainInvalidChar(string path)
        {
            if (path.Contains(@"\"))
                return true;
            if (path.Contains(@"/"))
                return true;
            if (path.Contains(@":"))
                return true;
            if (path.Contains(@"*"))
                return true;
            if (path.Contains(@"?"))
                return true;
            if (path.Contains(@""""))
                return true;
            if (path.Contains(@"<"))
                return true;
            if (path.Contains(@">"))
                return true;
            if (path.Contains(@"|"))
                return true;
            return false;
        }

        /// <summary>
        /// Looks up the child folder named currentFolderName under parentFolderID and returns its
        /// id. Returns "NETWORK_ERROR" on status 999 and "" on any other failure. On success it
        /// also replaces etagString with the scrip from the reply, which later requests then send.
        /// </summary>
        public string getFolderAttr(string currentFolderName, string parentFolderID, string inUserId)
        {
            const double doubleNumParentFolderId = -20;
            // parentFolderID must pass IsNumeric and be at least -20: "-20" and "5" go on, while
            // "-21" or a non-numeric id returns "" with a log entry.
            if (IsNumeric(parentFolderID))
            {
                if (Convert.ToInt64(parentFolderID) < doubleNumParentFolderId)
                {
                    logger.debugLog("ERROR", "getFolderAttr: propfind parent folder id number over range:" + parentFolderID);
                    return "";
                }
            }
            else
            {
                logger.debugLog("ERROR", "getFolderAttr: propfind parent folder id not Numeric:" + parentFolderID);
                return "";
            }

            //find/propfind/ parameters:
            //token            'required
            //scrip            'required
            //userid           'optional;default current user
            //parent           'required
            //find             'required
            //type             'required
            //answer <result><status>2</status></result>  '2: Invalid Token

            const string strNoFolderId = "";
            string result;
            string data;
            string newFolderId = strNoFolderId;
            XmlDocument xmlResult = new XmlDocument();
            // With no resolver set, LoadXml does not fetch external DTDs or entities referenced by
            // the response.
            xmlResult.XmlResolver = null;

            // For another user's folder the request adds isshared 1. Both variants are posted to
            // /find/propfind/ with the same three postData arguments.
            if (string.IsNullOrEmpty(inUserId) || inUserId == userID)
            {
                data = "<propfind><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><userid>" + userID + "</userid><parent>" + parentFolderID + "</parent><find>" + Obsaza.Utility.SimpleBase64.Encode(currentFolderName) + "</find><type>system.folder</type></propfind>";
            }
            else
            {
                data = "<propfind><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><userid>" + inUserId + "</userid><parent>" + parentFolderID + "</parent><find>" + Obsaza.Utility.SimpleBase64.Encode(currentFolderName) + "</find><type>system.folder</type><isshared>1</isshared></propfind>";
            }

            result = postData(SURL1.infoRelayURL + "/find/propfind/", data, true);
            // Each status test includes the closing tag, so "<status>2</status>" does not match
            // status 20 or 22. Status 2 calls CallApiStatus2OP and clears the token through
            // setToken; statuses 20 and 22 go to CallApiStatusNeedResetPwd; each of these returns
            // "".
            if (result.IndexOf("<status>2</status>") != -1)
            {
                CallApiStatus2OP();
                logger.debugLog("ERROR", "getCurrentFolderID: Invalid username / password.");

                setToken("");

                xmlResult = null;
                return "";
            }
            if (result.IndexOf("<status>20</status>") != -1)
            {
                logger.debugLog("ERROR", "getCurrentFolderID: status 20");
                CallApiStatusNeedResetPwd("20");
                return "";
            }
            if (result.IndexOf("<status>22</status>") != -1)
            {
                logger.debugLog("ERROR", "getCurrentFolderID: status 22");
                CallApiStatusNeedResetPwd("22");
                return "";
            }

            if (result.IndexOf("<status>999</status>") != -1)
            {
                //'cannot estalish connection
                logger.debugLog("ERROR", "getCurrentFolderID: Network error.");
                xmlResult = null;
                return "NETWORK_ERROR";
            }
            // Any other response without status 0 returns "", with no retry.
            if (result.IndexOf("<status>0</status>") == -1)
            {
                //<result><status>4</status><id>0</id></result>
                logger.debugLog("ERROR", "getCurrentFolderID: Unexcepted result.");
                xmlResult = null;
                return "";
            }

            try
            {
                xmlResult.LoadXml(result);

                // The response root must be a propfind element. Any other root leaves nodeList
                // empty, Item(0) gives null, and the catch returns "".
                XmlNodeList nodeList = xmlResult.SelectNodes("propfind");
                // The scrip is stored before the type and id are read, so etagString is updated
                // even if a later lookup fails and "" is returned.
                etagString = nodeList.Item(0).SelectNodes("scrip").Item(0).InnerText;
                string utypeString = nodeList.Item(0).SelectNodes("type").Item(0).InnerText;
                string mtimeString = System.Convert.ToString(System.Convert.ToUInt32((DateTime.UtcNow - unix_start_time).TotalSeconds));
                try
                {
                    // The id comes from attribute/finfo when that path exists. If any step is
                    // missing, the lookup throws and the plain id element is used instead.
                    newFolderId = nodeList.Item(0).SelectNodes("attribute").Item(0).SelectNodes("finfo").Item(0).InnerText; // folder exist get id
                }
                catch
                {
                    newFolderId = nodeList.Item(0).SelectNodes("id").Item(0).InnerText;
                }
            }
            catch
            {
                logger.debugLog("ERROR", "getFolderAttr: Invalid XML.");
                xmlResult = null;
                return "";
            }
            return newFolderId;
        }

        /// <summary>
        /// Looks up the file named currentFileName in folder currentFolderID and returns its id.
        /// Returns string.Empty when the reply's type is "system.notfund", "NETWORK_ERROR" on
        /// status 999, and "" on every other failure, so a missing file and a failed lookup both
        /// come back empty. Unlike getFolderAttr, it requires a token and does not copy the reply's
        /// scrip into etagString.
        /// </summary>
        public string getFileAttr(string currentFolderID, string currentFileName, string inUserId)
        {
            if (tokenString == "")
            {
                return "";
            }
            if (etagString == "")
            {
                etagString = "system.new";  // rename all don't care xml level security
            }

            const double doubleNumParentFolderId = -20;
            // Same parent id rule as getFolderAttr: the id must be numeric and not below -20.
            if (IsNumeric(currentFolderID))
            {
                if (Convert.ToInt64(currentFolderID) < doubleNumParentFolderId)
                {
                    logger.debugLog("ERROR", "getFileAttrpropfind: propfind parent folder id number over range:" + currentFolderID);
                    return "";
                }
            }
            else
            {
                logger.debugLog("ERROR", "getFileAttr: propfind parent folder id not Numeric:" + currentFolderID);
                return "";
            }

            string result, data;
            string newFileId;
            XmlDocument xmlResult = new XmlDocument();
            xmlResult.XmlResolver = null;

            // For another user's file, isshared 1 is added and postData receives a fourth
            // argument, true.
            if (string.IsNullOrEmpty(inUserId) || inUserId == userID)
            {
                data = "<propfind><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><userid>" + userID + "</userid><parent>" + currentFolderID + "</parent><find>" + Obsaza.Utility.SimpleBase64.Encode(currentFileName) + "</find><type>system.file</type></propfind>";
                result = postData(SURL1.infoRelayURL + "/find/propfind/", data, true);
            }
            else
            {
                data = "<propfind><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><userid>" + inUserId + "</userid><parent>" + currentFolderID + "</parent><find>" + Obsaza.Utility.SimpleBase64.Encode(currentFileName) + "</find><type>system.file</type><isshared>1</isshared></propfind>";
                result = postData(SURL1.infoRelayURL + "/find/propfind/", data, true, true);
            }

            // Status 2 empties tokenString directly, so this method, getCurrentFileID and
            // renameFolderFile return "" until a token is set again.
            if (result.IndexOf("<status>2</status>") != -1)
            {
                CallApiStatus2OP();
                tokenString = "";

                xmlResult = null;
                return "";
            }

            if (result.IndexOf("<status>20</status>") != -1)
            {
                logger.debugLog("ERROR", "propfind: status 20");
                CallApiStatusNeedResetPwd("20");
                return "";
            }
            if (result.IndexOf("<status>22</status>") != -1)
            {
                logger.debugLog("ERROR", "getCurrentFolderID: status 22");
                CallApiStatusNeedResetPwd("22");
                return "";
            }

            if (result.IndexOf("<status>999</status>") != -1)
            {
                //'cannot estalish connection
                logger.debugLog("ERROR", "getFileAttr(): Network Error.");

                xmlResult = null;
                return "NETWORK_ERROR";
            }
            if (result.IndexOf("<status>0</status>") == -1)
            {
                //<result><status>4</status><id>0</id></result>
                xmlResult = null;
                return "";
            }

            try
            {
                if (string.IsNullOrEmpty(result))
                {
                    logger.debugLog("ERROR", "getCurrentFileID propfind return null");
                    return "";
                }
                xmlResult.LoadXml(result);

                XmlNodeList nodeList = xmlResult.SelectNodes("propfind");
                // Any type other than "system.notfund" counts as found and the id element is read;
                // a reply without a type or id element throws and returns "".
                if (nodeList.Item(0).SelectNodes("type").Item(0).InnerText != "system.notfund")
                {
                    newFileId = nodeList.Item(0).SelectNodes("id").Item(0).InnerText;
                }
                else
                {
                    newFileId = string.Empty;
                }
            }

            catch
            {
                logger.debugLog("ERROR", "getCurrentFileID: Invalid XML.");
                return "";
            }

            return newFileId;
        }

        /// <summary>
        /// Same checks, request and return values as getFileAttr, inside an extra block. A request
        /// for another user's file here also calls postData with only three arguments, without the
        /// fourth true that getFileAttr passes.
        /// </summary>
        public string getCurrentFileID(string currentFolderID, string currentFileName, string inUserId)
        {
            if (tokenString == "")
            {
                return "";
            }
            if (etagString == "")
            {
                etagString = "system.new";  // rename all don't care xml level security
            }

            {
                const double doubleNumParentFolderId = -20;
                if (IsNumeric(currentFolderID))
                {
                    if (Convert.ToInt64(currentFolderID) < doubleNumParentFolderId)
                    {
                        logger.debugLog("ERROR", "getCurrentFileID: propfind parent folder id number over range:" + currentFolderID);
                        return "";
                    }
                }
                else
                {
                    logger.debugLog("ERROR", "getCurrentFileID: propfind parent folder id not Numeric:" + currentFolderID);
                    return "";
                }

                string result;
                string data;
                string newFileId;
                XmlDocument xmlResult = new XmlDocument();
                xmlResult.XmlResolver = null;

                if (string.IsNullOrEmpty(inUserId) || inUserId == userID)
                {
                    data = "<propfind><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><userid>" + userID + "</userid><parent>" + currentFolderID + "</parent><find>" + Obsaza.Utility.SimpleBase64.Encode(currentFileName) + "</find><type>system.file</type></propfind>";
                }
                else
                {
                    data = "<propfind><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><userid>" + inUserId + "</userid><parent>" + currentFolderID + "</parent><find>" + Obsaza.Utility.SimpleBase64.Encode(currentFileName) + "</find><type>system.file</type><isshared>1</isshared></propfind>";
                }

                result = postData(SURL1.infoRelayURL + "/find/propfind/", data, true);

                if (result.IndexOf("<status>2</status>") != -1)
                {
                    CallApiStatus2OP();
                    tokenString = "";

                    xmlResult = null;
                    return "";
                }

                if (result.IndexOf("<status>20</status>") != -1)
                {
                    logger.debugLog("ERROR", "propfind: status 20");
                    CallApiStatusNeedResetPwd("20");
                    return "";
                }
                if (result.IndexOf("<status>22</status>") != -1)
                {
                    logger.debugLog("ERROR", "getCurrentFolderID: status 22");
                    CallApiStatusNeedResetPwd("22");
                    return "";
                }

                if (result.IndexOf("<status>999</status>") != -1)
                {
                    //'cannot estalish connection
                    xmlResult = null;
                    return "NETWORK_ERROR";
                }
                if (result.IndexOf("<status>0</status>") == -1)
                {
                    //<result><status>4</status><id>0</id></result>
                    xmlResult = null;
                    return "";
                }

                try
                {
                    if (string.IsNullOrEmpty(result))
                    {
                        logger.debugLog("ERROR", "getCurrentFileID propfind return null");
                        return "";
                    }
                    xmlResult.LoadXml(result);

                    XmlNodeList nodeList = xmlResult.SelectNodes("propfind");
                    // The test is the reverse of the one in getFileAttr but gives the same result:
                    // "system.notfund" yields string.Empty, and any other type yields the id.
                    if (nodeList.Item(0).SelectNodes("type").Item(0).InnerText == "system.notfund")
                    {
                        newFileId = string.Empty;
                    }
                    else
                    {
                        // if another user's file contain encrypted <type>, so do if the (nodeList.Item(0).SelectNodes("type").Item(0).InnerText == "system.file")
                        newFileId = nodeList.Item(0).SelectNodes("id").Item(0).InnerText;
                    }
                }

                catch
                {
                    logger.debugLog("ERROR", "getCurrentFileID: Invalid XML.");
                    return "";
                }

                return newFileId;
            }
        }

        // Set/Clear locked file to lock other directx action
        private void setLockedFile(string filepath, bool isBackup)
        {
            // Writes filepath as the LockedFile value under this user's OnProcessingUploadFile
            // registry key. An empty filepath also empties the upload progress values, then either
            // the backup values or the sync-folder values depending on isBackup. All exceptions
            // are swallowed, and the clearing comes after the registry write in the same try, so a
            // failed write skips the clearing as well.
            try
            {
                // We think must not lock device change check role
                RegistryKey rk = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\Contoso\\OmniStore\\LorraVel\\" + userID + "\\File\\OnProcessingUploadFile"));
                rk.SetValue("LockedFile", filepath);
                rk.Close();

                // just clear the data,file will deleted next loop in format processbar
                if (filepath == "")
                {
                    // These five upload values are emptied whatever isBackup is.
                    updateOnProcessingFileValue("OnProcessingUploadFile", "FilePath", "");
                    updateOnProcessingFileValue("OnProcessingUploadFile", "ProcessedSize", "");
                    updateOnProcessingFileValue("OnProcessingUploadFile", "FileSize", "");
                    updateOnProcessingFileValue("OnProcessingUploadFile", "isBackup", "");
                    updateOnProcessingFileValue("OnProcessingUploadFile", "addTotal", "");

                    if (isBackup)
                    {
                        updateOnProcessingFileValue("OnProcessingBackupFile", "FilePath", "");
                        updateOnProcessingFileValue("OnProcessingBackupFile", "ProcessedSize", "");
                        updateOnProcessingFileValue("OnProcessingBackupFile", "FileSize", "");
                    }
                    else
                    {
                        updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "Direction", "");
                        updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "FilePath", "");
                        updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "ProcessedSize", "");
                        updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "FileSize", "");
                    }
                }
            }
            catch
            {
            }
        }
        // Get locked file
        private string getLockedFile()
        {
            // Returns the LockedFile value that setLockedFile stores, or "" when reading throws.
            // When the key opens but has no LockedFile value, RegistryKey.GetValue returns null
            // and the cast keeps it, so the result is null rather than "".
            string LockedFile = "";
            try
            {
                RegistryKey rk = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\Contoso\\OmniStore\\LorraVel\\" + userID + "\\File\\OnProcessingUploadFile"));
                LockedFile = (string) rk.GetValue("LockedFile");
                rk.Close();
            }
            catch
            {
            }
            return LockedFile;
        }

        /// <summary>
        /// Returns true only when path equals one of the value names under this user's BackupRule
        /// key, after both are lowercased with CurrentUICulture. Example: "D:\Photos" matches a
        /// value named "d:\photos", while "D:\Photos\Trips" matches only if it is listed itself.
        /// Any exception gives false.
        /// </summary>
        private bool IsRoot(string path)
        {

            // folder is backup root or its subFoldors
            bool rt = false;
            try
            {
                RegistryKey r = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\Contoso\\OmniStore\\LorraVel\\" + userID + "\\BackupRule"));
                string[] values = r.GetValueNames();

                foreach (string value in values)
                {
                    if (value.ToLower(CultureInfo.CurrentUICulture) == path.ToLower(CultureInfo.CurrentUICulture))
                    {
                        rt = true;
                        break;
                    }
                }
                r.Close();
                r = null;
            }
            catch
            {
            }

            return rt;
        }
        /// <summary>
        /// Returns true when work should stop. That is always the case when getBackupEnable is
        /// false. For a backup it is also true when getRealBackEnable is false or
        /// checkIfNeedDropBackupBecauseofScheduleStopTime is true; otherwise it is true when
        /// getDisableSync is true. If any of these checks throws, the result is false and work
        /// continues.
        /// </summary>
        private bool isStopOpNow(bool isBackup)
        {
            try
            {
                if (!(getBackupEnable()))
                {
                    return true;
                }

                if (isBackup)
                {
                    // on/off-line Backup Folders
                    // will not check CheckForUserRequestedNextStep when offline backup because the CheckForUserRequestedNextStep may cause wb event chain dead to redirect error page
                    // background timer will redirect but not here
                    if (!(getRealBackEnable()) || checkIfNeedDropBackupBecauseofScheduleStopTime())
                    {
                        return true;
                    }
                }
                else
                {
                    // Main Syncing Folders
                    if (getDisableSync())
                    {
                        return true;
                    }
                }
            }
            catch
            {
            }
            return false;
        }

    }
}
