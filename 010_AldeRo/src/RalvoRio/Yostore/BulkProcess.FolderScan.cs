using System;
using System.Text;
using System.Xml;
using System.IO;

namespace RalvoRio.Yostore
{
    internal partial class BulkProcess
    {
        /// <summary>
        /// 對一個目錄進行上傳資料與掃描，這是個遞回功能。
        /// </summary>
        /// <param name="uploadPath">要上傳的本地目錄</param>
        /// <param name="currentID">本地目錄對照的ID</param>
        /// <param name="isBackup">是否為備份目錄</param>
        public void scanAFolder(string uploadPath, string currentID, bool isBackup, bool computeStat, string inPrivilege, string inUserid, long FileSizeLimit, string FileExtLimit, bool checkPrivilege)
        {
            // An empty currentID ends the scan at once unless only statistics are being computed;
            // with computeStat true the walk goes on even without a remote folder ID.
            if (currentID == "" && !computeStat)
            {
                logger.debugLog("INFO", "scanAFolder pass.");
                return;
            }
            logger.debugLog("INFO", "scanAFolder start." + uploadPath);

            // Both rights start as true and are narrowed below only when inPrivilege has two or
            // more characters and inUserid differs from this.userID, compared case-insensitively.
            // inPrivilege must not be null, because its Length is read before any try block.
            bool canReadFolder = true;
            bool canUploadFolder = true;
            if (inPrivilege.Length > 1)
            {
                try
                {
                    if (inUserid.ToLower() != this.userID.ToLower())
                    {
                        // The first privilege character is read as one hex digit and written as
                        // binary, left-padded to four characters. For "A" the result is "1010":
                        // position 0 is '1', so uploading stays allowed, and position 2 is '1', so
                        // reading stays allowed. For "4" the result is "0100", and both positions
                        // are '0', so both rights are cleared.
                        string tstr = Convert.ToString(Convert.ToInt64(inPrivilege.Substring(0, 1).ToUpper(), 16), 2);
                        while (tstr.Length < 4)
                        {
                            tstr = "0" + tstr;
                        }
                        if (tstr.Substring(0, 1) == "0")
                        {
                            canUploadFolder = false;
                        }
                        if (tstr.Substring(2, 1) == "0")
                        {
                            canReadFolder = false;
                        }

                        string tstr2 = Convert.ToString(Convert.ToInt64(inPrivilege.Substring(1, 1).ToUpper(), 16), 2);
                        while (tstr2.Length < 4)
                        {
                            tstr2 = "0" + tstr2;
                        }
                    }
                }
                catch
                {
                    // A first character that is not a hex digit makes Convert.ToInt64 throw, and
                    // the error is only logged, so both rights stay true.
                    logger.debugLog("INFO", "Scan a folder error in inPrivilege:" + inPrivilege + " Path:" + uploadPath);
                }
            }

            try
            {
                // A path that is a file is handled on its own here. A directory goes through the
                // branch further down, and a path that is neither is marked "-1".
                if (File.Exists(uploadPath))
                {
                    if (canReadFolder)
                    {
                        if (!isInExcludeList(uploadPath, isBackup))
                        {
                            if (computeStat)
                            {
                                // In statistics mode nothing is uploaded. The file is counted
                                // under its own path and also under the "" key, and FILE_STAT is
                                // set to "1". The loop pauses 5 ms for each file.
                                System.Threading.Thread.Sleep(5);
                                //取得檔案長度
                                int ifilesize = 0;
                                // If the length cannot be read, the error is logged and the file
                                // is still counted, with size 0.
                                try
                                {

                                    System.IO.FileInfo fi = new System.IO.FileInfo(uploadPath);
                                    ifilesize = (int)fi.Length;
                                }
                                catch (Exception ex)
                                {
                                    logger.debugLog("INFO", "scanAFolder error(get fileSize):" + ex.Message + "   Path:" + uploadPath);
                                }

                                addRuleStatValue(uploadPath, "TotalFiles", 1);
                                addRuleStatValue(uploadPath, "TotalSize", ifilesize);

                                addRuleStatValue("", "TotalFiles", 1);
                                addRuleStatValue("", "TotalSize", ifilesize);

                                setMirrorValue("FILE_STAT", uploadPath, "1");

                                // A FileSizeLimit of zero or less turns the size check off. An
                                // over-limit file is recorded with "-221:" plus the limit, for
                                // example "-221:1048576" for a 1048576-byte limit. Its FILE_STAT2
                                // is cleared and the method returns without counting the file as
                                // processed.
                                if (FileSizeLimit > 0 && ifilesize > FileSizeLimit)
                                {
                                    logger.debugLog("INFO", "scanAFolder upload File pass(1), fileSize>" + FileSizeLimit + "   Path:" + uploadPath);
                                    updateProblemFileList(uploadPath, "-221:" + FileSizeLimit, ProblemFilesType.sync_scan_local);
                                    setMirrorValue("FILE_STAT2", uploadPath, "");
                                    return;
                                }

                                // A file refused by IsFileExtCanSync is recorded with "-100" and
                                // leaves the method the same way, so it is never counted as
                                // processed.
                                if (!IsFileExtCanSync(uploadPath, FileExtLimit))
                                {
                                    logger.debugLog("INFO", "scanAFolder upload File pass(1), file Ext Limit(" + FileExtLimit + "), Path:" + uploadPath);
                                    updateProblemFileList(uploadPath, "-100", ProblemFilesType.sync_scan_local);
                                    setMirrorValue("FILE_STAT2", uploadPath, "");
                                    return;
                                }

                                // Presentation "1" means the file already counts as done, so it is
                                // added to the processed totals. An unset presentation is set to
                                // "0". Any other value leaves the processed counters untouched.
                                if (getPresentation(uploadPath) == "1")
                                {
                                    addRuleStatValue(uploadPath, "ProcessedFiles", 1);
                                    addRuleStatValue(uploadPath, "ProcessedSize", ifilesize);

                                    addRuleStatValue("", "ProcessedFiles", 1);
                                    addRuleStatValue("", "ProcessedSize", ifilesize);

                                    setMirrorValue("FILE_STAT2", uploadPath, "1");
                                }
                                else
                                if (getPresentation(uploadPath) == "")
                                {
                                    setMirrorValue("FILE_STAT2", uploadPath, "");
                                    // Both operands of | are always evaluated. The presentation is
                                    // written unless PCFolderID is "-10000" and this is a backup
                                    // scan at the same time.
                                    if (!(PCFolderID == "-10000") | !isBackup)
                                    {
                                        setPresentation(uploadPath, "0", isBackup);
                                    }
                                }
                            }
                            else
                            {
                                // ufr starts as a success with Status -999. If the retry loop
                                // never runs (MaxConnRetryCount of 0 or multi_retry false), or it
                                // leaves through the pre-check break on its first pass, the
                                // failure handling after the loop is skipped.
                                uploadFile_Return ufr;
                                ufr.UpoadOK = true;
                                ufr.Status = -999;


                                // Each pass re-reads the size, runs the pre-check, checks for a
                                // stop request, uploads, and then either stops on success or uses
                                // the returned Status to decide whether another attempt follows.
                                for (int i = 0; i < this.MaxConnRetryCount && multi_retry; i++)
                                {

                                    long ifilesize = getFileSize(uploadPath);

                                    //20130710 Add product STAT
                                    if (getMirrorValue("FILE_STAT", uploadPath) == "")
                                    {
                                        addRuleStatValue(uploadPath, "TotalFiles", 1);
                                        addRuleStatValue(uploadPath, "TotalSize", ifilesize);

                                        addRuleStatValue("", "TotalFiles", 1);
                                        addRuleStatValue("", "TotalSize", ifilesize);

                                        setMirrorValue("FILE_STAT", uploadPath, "1");
                                    }


                                    //檢查FileSizeLimit跟是否檔案有上傳中止的可能。
                                    if (!UploadFileStatusHandler_Pre(isBackup, uploadPath, FileSizeLimit, FileExtLimit))
                                    {
                                        i = MaxConnRetryCount;
                                        break;
                                    }

                                    // A stop request is checked both before and after the upload.
                                    // Returning here skips the failure marks and the history entry
                                    // below.
                                    if (isStopOpNow(isBackup))
                                    {
                                        //增加中止功能
                                        return;
                                    }

                                    ufr = uploadFile(uploadPath, currentID, isBackup, false, true, false);

                                    if (isStopOpNow(isBackup))
                                    {
                                        //增加中止功能
                                        return;
                                    }

                                    if (ufr.UpoadOK)//如果上傳成功就離開
                                    {
                                        //2012-10-17 add for ContScan
                                        if (getMirrorValue("FILE_STAT2", uploadPath) == "")
                                        {
                                            addRuleStatValue(uploadPath, "ProcessedFiles", 1);
                                            addRuleStatValue(uploadPath, "ProcessedSize", ifilesize);

                                            addRuleStatValue("", "ProcessedFiles", 1);
                                            addRuleStatValue("", "ProcessedSize", ifilesize);

                                            setMirrorValue("FILE_STAT2", uploadPath, "1");
                                        }
                                        //20130429 file upload mark all parent folder "F" add
                                        //20130625 mark file copy success before presentation 1
                                        setMirrorValue("PRESENTATION", triggerfullPath, "1");
                                        break;
                                    }
                                    else//如果上傳失敗
                                    {
                                        // Statuses rejected by UploadFileStatusHandler_After (221,
                                        // -400, -999) end the retries. Otherwise
                                        // UploadFileStatusHandler_Risk ends them for statuses 550
                                        // to 553 after recording the problem. Any other status
                                        // sets the file's PRESENTATION to "0" and lets the loop
                                        // try again.
                                        if (!UploadFileStatusHandler_After(ufr))
                                        {
                                            i = MaxConnRetryCount;
                                        }
                                        else
                                        {

                                            if (!UploadFileStatusHandler_Risk(ufr, isBackup, uploadPath))
                                            {
                                                i = MaxConnRetryCount;
                                            }
                                            else
                                            {
                                                //20130429 file upload mark all parent folder "F" add
                                                setMirrorValue("PRESENTATION", uploadPath, "0");
                                            }
                                        }

                                        // The log line and the pause run after every failed
                                        // attempt, including one that has just pushed the counter
                                        // to its limit. MaxConnRetrySleep is in seconds and is
                                        // multiplied by 1000 for Thread.Sleep.
                                        logger.debugLog("INFO", "Scan a folder upload file error! retry=" + Convert.ToString(i) + " " + uploadPath);

                                        System.Threading.Thread.Sleep(this.MaxConnRetrySleep * 1000);
                                    }

                                }
                                // When the final result is still a failure, lastChangeSeq is
                                // cleared for non-backup scans. SetAllParentPRESENTATION then
                                // marks every parent folder's presentation "0", and a "Fail"
                                // history entry is added.
                                if (!ufr.UpoadOK)
                                {
                                    if (!isBackup) { lastChangeSeq = ""; }
                                    //20130429 file upload mark all parent folder "F" add
                                    SetAllParentPRESENTATION(uploadPath, "0");

                                    logger.addHistory("upload:" + uploadPath, "Fail", isBackup);
                                }
                            }
                        }
                    }
                    else
                    {
                        // A file the user may not read is marked "-1" and is neither uploaded nor
                        // counted.
                        setPresentation(uploadPath, "-1", isBackup);
                    }
                }
                else if (Directory.Exists(uploadPath))
                {
                    //檢查這個資料夾的權限
                    System.Collections.Hashtable FolderPrivilege = new System.Collections.Hashtable();
                    // FolderPrivilege maps a subfolder's raw name to its privilege string. It
                    // stays empty unless checkPrivilege is set and the browsefolder reply parses,
                    // and an empty map lets every subfolder through the privilege test further
                    // down.
                    if (checkPrivilege)
                    {
                        string msg = "";
                        string recvmsg = "";
                        // The request names inUserid when one is given and this.userID otherwise.
                        // showprivilege 1 is sent with it, along with the current token, scrip and
                        // the folder ID being scanned.
                        if (String.IsNullOrEmpty(inUserid))
                        {
                            msg = "<browse><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><userid>" + userID + "</userid><folderid>" + currentID + "</folderid><language>" + this.userLanguage + "</language><showprivilege>1</showprivilege></browse>";
                        }
                        else
                        {
                            //使用inUserid
                            msg = "<browse><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><userid>" + inUserid + "</userid><folderid>" + currentID + "</folderid><language>" + this.userLanguage + "</language><showprivilege>1</showprivilege></browse>";
                        }

                        // API_CheckAndWait is called for the same endpoint immediately before the
                        // post, so every browsefolder request made here goes through that check
                        // first.
                        OBPD.API_Limit.API_CheckAndWait("/inforelay/browsefolder/");
                        recvmsg = postData(SURL1.infoRelayURL + "/inforelay/browsefolder/", msg, false);
                        // Only a reply containing "<status>0</status>" is parsed. Any other reply
                        // leaves FolderPrivilege empty.
                        if (recvmsg.IndexOf("<status>0</status>") != -1)//有收到檔名
                        {
                            XmlDocument xmldoc = new XmlDocument();
                            // With XmlResolver set to null, LoadXml does not resolve external
                            // resources referenced by the reply.
                            xmldoc.XmlResolver = null;
                            XmlNodeList xnl;
                            XmlNodeList xnl2 = null;
                            try
                            {
                                xmldoc.LoadXml(recvmsg);
                                xnl = xmldoc.SelectNodes("browse");
                                xmldoc = null;
                                // The scrip value from the reply replaces etagString, so later
                                // requests carry the value returned here.
                                this.etagString = xnl.Item(0).SelectNodes("scrip").Item(0).InnerText;
                                //取得一般檔案數
                                System.Xml.XmlNodeList xnl1 = xnl.Item(0).SelectNodes("file");
                                //取得目錄數
                                xnl2 = xnl.Item(0).SelectNodes("folder");
                            }
                            catch (Exception ex)
                            {
                                // If the reply does not parse or lacks these nodes, xnl2 stays
                                // null. The foreach below then throws, and its outer catch leaves
                                // the map empty.
                                logger.debugLog("ERROR", "Scan a folder checkPrivilege: browsefolder Error." + ex.Message);
                                if (this.ShowAllLog) { logger.debugLog("INFO", "Scan a folder checkPrivilege browsefolder XML:" + recvmsg); }
                            }

                            try
                            {
                                foreach (XmlNode xn in xnl2)
                                {
                                    //偵測目錄資訊
                                    try
                                    {
                                        // Each folder node's rawfilename becomes the key, and the
                                        // privilege falls back to inPrivilege when the node has
                                        // none. A repeated name makes Hashtable.Add throw into the
                                        // empty catch, so the first entry wins. A node without
                                        // rawfilename is skipped.
                                        string fid = ""; string tpriv = inPrivilege;
                                        fid = xn.SelectNodes("rawfilename")[0].InnerText;

                                        try
                                        {
                                            tpriv = xn.SelectNodes("privilege")[0].InnerText;
                                        }
                                        catch { }

                                        FolderPrivilege.Add(fid, tpriv);
                                    }
                                    catch
                                    {
                                    }
                                }
                            }
                            catch { }

                        }
                    }

                    // The local folder is tied to currentID in the mirror only when no FOLDER_ID
                    // has been stored yet. An existing mapping is kept.
                    if (getMirrorValue("FOLDER_ID", uploadPath) == "")
                    {
                        setMirrorValue("FOLDER_ID", uploadPath, currentID);
                    }

                    // isAllFileIsUploaded turns false only when a file upload ends in failure or
                    // uploadFolder returns false for a subfolder. Files left out by exclusion,
                    // limits or the pre-check leave it true.
                    bool isAllFileIsUploaded = true;

                    // Either right is enough to scan the contents. A folder with neither is marked
                    // "-1" in the else branch.
                    if (canReadFolder | canUploadFolder)
                    {
                        //掃瞄目錄
                        string[] subFiles = SystemIODirectoryGetFiles(uploadPath, "*.*");
                        //執行清除問題檔   
                        ClearErrorFitemInFolder(uploadPath, true);

                        //掃瞄子目錄
                        string[] subFolders = SystemIODirectoryGetDirectories(uploadPath, "*");

                        // An unset folder presentation is set from the contents listed: "0" when
                        // the folder holds any file or subfolder and "1" when it is empty. The
                        // same PCFolderID and backup exception as for single files applies.
                        if (getPresentation(uploadPath) == "")
                        {
                            if (!(PCFolderID == "-10000") | !isBackup)
                            {
                                if (subFiles.Length != 0 || subFolders.Length != 0)
                                {
                                    setPresentation(uploadPath, "0", isBackup);
                                }
                                else
                                {
                                    setPresentation(uploadPath, "1", isBackup);
                                }
                            }
                        }

                        #region 處理檔案
                        //處理目錄內之檔案
                        for (int i = 0; i < subFiles.Length; i++)
                        {

                            //2012-08-08 added for exclude list
                            if (!isInExcludeList(subFiles[i], isBackup))
                            {
                                // Statistics mode for the files in the folder follows the
                                // single-file path but uses bIsOK instead of returning. A file
                                // over the size limit or with a refused extension is skipped, and
                                // the loop moves on to the next file.
                                if (computeStat)
                                {
                                    System.Threading.Thread.Sleep(5);
                                    //取得檔案長度
                                    int ifilesize = 0;
                                    try
                                    {

                                        System.IO.FileInfo fi = new System.IO.FileInfo(subFiles[i]);
                                        ifilesize = (int)fi.Length;
                                    }
                                    catch (Exception ex)
                                    {
                                        logger.debugLog("INFO", "Scan a folder error(get fileSize 1):" + ex.Message + "   Path:" + uploadPath);
                                    }

                                    addRuleStatValue(subFiles[i], "TotalFiles", 1);
                                    addRuleStatValue(subFiles[i], "TotalSize", ifilesize);

                                    addRuleStatValue("", "TotalFiles", 1);
                                    addRuleStatValue("", "TotalSize", ifilesize);

                                    setMirrorValue("FILE_STAT", subFiles[i], "1");

                                    bool bIsOK = true;

                                    if (FileSizeLimit > 0 && ifilesize > FileSizeLimit)
                                    {
                                        logger.debugLog("INFO", "scanAFolder upload File(from folder) pass(3), fileSize>" + FileSizeLimit + "   Path:" + uploadPath);
                                        updateProblemFileList(subFiles[i], "-221:" + FileSizeLimit, ProblemFilesType.sync_scan_local);
                                        setMirrorValue("FILE_STAT2", subFiles[i], "");
                                        bIsOK = false;
                                    }
                                    if (bIsOK)
                                    {
                                        if (!IsFileExtCanSync(subFiles[i], FileExtLimit))
                                        {
                                            logger.debugLog("INFO", "scanAFolder upload File(from folder) pass(3), file Ext Limit(" + FileExtLimit + "), Path:" + uploadPath);
                                            updateProblemFileList(subFiles[i], "-100", ProblemFilesType.sync_scan_local);
                                            setMirrorValue("FILE_STAT2", subFiles[i], "");
                                            bIsOK = false;
                                        }
                                    }
                                    if (bIsOK)
                                    {
                                        if (getPresentation(subFiles[i]) == "1")
                                        {
                                            addRuleStatValue(subFiles[i], "ProcessedFiles", 1);
                                            addRuleStatValue(subFiles[i], "ProcessedSize", ifilesize);

                                            addRuleStatValue("", "ProcessedFiles", 1);
                                            addRuleStatValue("", "ProcessedSize", ifilesize);

                                            setMirrorValue("FILE_STAT2", subFiles[i], "1");
                                        }
                                        else if (getPresentation(subFiles[i]) == "")
                                        {
                                            setPresentation(subFiles[i], "0", isBackup);
                                            setMirrorValue("FILE_STAT2", subFiles[i], "");
                                        }
                                    }
                                }
                                else
                                {
                                    // Upload mode uses the same retry pattern as the single-file
                                    // path. ufr2 is seeded as a success with Status -999, so an
                                    // exit before any upload leaves the file out of the failure
                                    // handling.
                                    System.Threading.Thread.Sleep(1);

                                    uploadFile_Return ufr2;
                                    ufr2.UpoadOK = true;
                                    ufr2.Status = -999;

                                    for (int i2 = 0; i2 < this.MaxConnRetryCount && multi_retry; i2++)
                                    {

                                        long ifilesize2 = getFileSize(subFiles[i]);

                                        //20130710 Add product STAT
                                        if (getMirrorValue("FILE_STAT", subFiles[i]) == "")
                                        {
                                            addRuleStatValue(subFiles[i], "TotalFiles", 1);
                                            addRuleStatValue(subFiles[i], "TotalSize", ifilesize2);

                                            addRuleStatValue("", "TotalFiles", 1);
                                            addRuleStatValue("", "TotalSize", ifilesize2);

                                            setMirrorValue("FILE_STAT", subFiles[i], "1");
                                        }

                                        //檢查FileSizeLimit跟是否檔案有上傳中止的可能。
                                        if (!UploadFileStatusHandler_Pre(isBackup, subFiles[i], FileSizeLimit, FileExtLimit))
                                        {
                                            i2 = MaxConnRetryCount;
                                            break;
                                        }

                                        if (isStopOpNow(isBackup))
                                        {
                                            //增加中止功能
                                            return;
                                        }
                                        //2012-07-09 當檔案有變動時 是否要變更lastChangeSeq是一個問題 目前建議子目錄有更改時 只要使用上次的ID搜尋就好
                                        ufr2 = this.uploadFile(subFiles[i], currentID, isBackup, computeStat, subFiles.Length == i + 1, false);

                                        if (isStopOpNow(isBackup))
                                        {
                                            //增加中止功能
                                            return;
                                        }

                                        if (ufr2.UpoadOK)//如果上傳成功就離開
                                        {
                                            //2012-10-17 add for ContScan
                                            if (getMirrorValue("FILE_STAT2", subFiles[i]) == "")
                                            {
                                                addRuleStatValue(subFiles[i], "ProcessedFiles", 1);
                                                addRuleStatValue(subFiles[i], "ProcessedSize", ifilesize2);

                                                addRuleStatValue("", "ProcessedFiles", 1);
                                                addRuleStatValue("", "ProcessedSize", ifilesize2);

                                                setMirrorValue("FILE_STAT2", subFiles[i], "1");
                                            }

                                            //20130429 file upload mark all parent folder "F" add
                                            setMirrorValue("PRESENTATION", subFiles[i], "1");
                                            break;
                                        }
                                        else//如果上傳失敗
                                        {
                                            if (!UploadFileStatusHandler_After(ufr2))
                                            {
                                                i2 = MaxConnRetryCount;

                                            }
                                            else
                                            {

                                                if (!UploadFileStatusHandler_Risk(ufr2, isBackup, subFiles[i]))
                                                {
                                                    i2 = MaxConnRetryCount;

                                                }
                                                else
                                                {
                                                    //20130429 file upload mark all parent folder "F" add
                                                    setMirrorValue("PRESENTATION", subFiles[i], "0");
                                                }
                                            }
                                            logger.debugLog("INFO", "Scan a folder upload file error! retry=" + Convert.ToString(i2) + " " + subFiles[i]);

                                            System.Threading.Thread.Sleep(this.MaxConnRetrySleep * 1000);
                                        }
                                    }
                                    // A final failure here also clears isAllFileIsUploaded, so the
                                    // folder itself is marked "0" at the end of the scan.
                                    if (!ufr2.UpoadOK)
                                    {
                                        if (!isBackup) { lastChangeSeq = ""; }
                                        isAllFileIsUploaded = false;

                                        //20130429 file upload mark all parent folder "F" add
                                        SetAllParentPRESENTATION(subFiles[i], "0");

                                        //紀錄歷遍史
                                        logger.addHistory("upload:" + subFiles[i], "Fail", isBackup);
                                    }
                                }
                            }
                        }
                        #endregion

                        //處理目錄內子目錄
                        string ShowMsg = "scanAFolder Pass UnSync Folder, folder:";
                        System.Text.StringBuilder sb = new System.Text.StringBuilder(ShowMsg); ;
                        for (int i = 0; i < subFolders.Length; i++)
                        {
                            if (!isInExcludeList(subFolders[i], isBackup))
                            {
                                //依ID清單檢查權限
                                string ftpriv = inPrivilege;
                                // Each subfolder starts with the caller's privilege and is allowed
                                // unless a looked-up privilege says otherwise.
                                bool allowed = true;
                                if (FolderPrivilege.Count > 0)
                                {
                                    try
                                    {
                                        // The last path segment after any trailing backslash is
                                        // the lookup key, so "C:\Data\Docs\" gives "Docs". A name
                                        // missing from the map returns null, and Substring on null
                                        // throws into the empty catch, so that folder stays
                                        // allowed. A privilege whose first character is "0" or "4"
                                        // blocks the folder.
                                        string t_dirName = subFolders[i];
                                        if (t_dirName.EndsWith("\\")) { t_dirName = t_dirName.Substring(0, t_dirName.Length - 1); }
                                        t_dirName = t_dirName.Substring(t_dirName.LastIndexOf("\\") + 1);

                                        ftpriv = (string)FolderPrivilege[t_dirName];
                                        if ((ftpriv.Substring(0, 1) == "0") | (ftpriv.Substring(0, 1) == "4"))
                                        {
                                            allowed = false;
                                        }
                                    }
                                    catch { }
                                }

                                #region 針對SelectiveFlag來進行更多忽略不上傳的檢查
                                // Names are lowercased with the current culture before lookup, so
                                // rule keys must be lowercase to match. A hit in any of the three
                                // rule sets below skips the subfolder, and the name is added to sb
                                // for the log.
                                bool Unsync_flag = false;
                                string CheckFileName = Path.GetFileName(subFolders[i]);
                                //2012-10-19 add for modify file name to lowcase
                                if (SelectiveSyncRule != null)
                                {
                                    // SelectiveSyncRule applies only to direct children of
                                    // mainSyncFolderID, and SelectiveTeamRule only to direct
                                    // children of TeamFolderID.
                                    if (currentID == this.mainSyncFolderID)
                                    {
                                        if (SelectiveSyncRule.ContainsKey(CheckFileName.ToLower(System.Globalization.CultureInfo.CurrentCulture)))
                                        {
                                            Unsync_flag = true;
                                            sb.Append(CheckFileName);
                                            sb.Append(",");
                                        }
                                    }
                                }
                                //2012-08-17 for SelectiveSync Team Folder
                                if (SelectiveTeamRule != null)
                                {
                                    if (currentID == this.TeamFolderID)
                                    {
                                        if (SelectiveTeamRule.ContainsKey(CheckFileName.ToLower(System.Globalization.CultureInfo.CurrentCulture)))
                                        {
                                            Unsync_flag = true;
                                            sb.Append("(Team)" + CheckFileName);
                                            sb.Append(",");
                                        }
                                    }
                                }

                                //2012-08-24 for Business folder
                                if (this.specialFolderListCount > 0)
                                {
                                    // specialFolderIDList and specialFolderUnSyncList are read in
                                    // parallel by index, up to specialFolderListCount. The unsync
                                    // entry is matched against the name wrapped in colons. For
                                    // ":photos:docs:", the subfolder "Docs" gives ":docs:" and is
                                    // skipped, while "doc" is not matched. The first hit ends the
                                    // search.
                                    for (int bi = 0; bi < this.specialFolderListCount; bi++)
                                    {
                                        if (currentID == this.specialFolderIDList[bi])
                                        {
                                            if (this.specialFolderUnSyncList[bi].IndexOf(":" + CheckFileName.ToLower(System.Globalization.CultureInfo.CurrentCulture) + ":") >= 0)
                                            {
                                                sb.Append("(Business)" + CheckFileName);
                                                sb.Append(",");

                                                Unsync_flag = true;
                                                break;
                                            }
                                        }
                                    }
                                }
                                #endregion

                                // Only subfolders that are neither excluded by a rule nor blocked
                                // by privilege go to uploadFolder. A false result marks this
                                // folder as not fully uploaded.
                                if (!Unsync_flag && allowed) //2012-12-26 add for UnSyncBak
                                {
                                    if (!uploadFolder(subFolders[i], currentID, isBackup, computeStat, false, true, FileSizeLimit, FileExtLimit))
                                    {
                                        isAllFileIsUploaded = false;
                                    }
                                }
                            }

                        }
                        // The skipped names are logged only when ShowAllLog is on and at least one
                        // name was appended. Whether a name was appended is found by comparing the
                        // builder's text with the bare prefix.
                        if (ShowAllLog) { if (sb.ToString() != ShowMsg) { logger.debugLog("INFO", sb.ToString()); } }

                        sb = null;

                        // In upload mode the folder's final presentation is "1" when every file
                        // and allowed subfolder succeeded, and "0" otherwise. Statistics mode
                        // keeps the value set earlier.
                        if (!computeStat)
                        {
                            if (!(PCFolderID == "-10000") | !isBackup)
                            {
                                if (isAllFileIsUploaded)
                                {
                                    setPresentation(uploadPath, "1", true);
                                }
                                else
                                {
                                    setPresentation(uploadPath, "0", true);
                                }
                            }
                        }
                    }
                    else//處理PCFolder
                    {
                        setPresentation(uploadPath, "-1", isBackup);
                    }
                }
                else//處理PCFolder
                {
                    // A path that exists neither as a file nor as a directory is also marked "-1".
                    setPresentation(uploadPath, "-1", isBackup);
                }
            }
            catch (Exception ex)
            {
                // Any exception not handled further in is logged with its stack trace and not
                // rethrown, so the caller goes on after a failed folder.
                logger.debugLog("ERROR", "Scan a folder error, message = " + ex.Message + ", stack trace = " + ex.StackTrace);
            }
        }

        /// <summary>
        /// 檢查FileSizeLimit與FileExtLimit且防止掃到影音檔被轉檔
        /// </summary>
        /// <param name="isBackup"></param>
        /// <param name="filePath"></param>
        /// <param name="FileSizeLimit"></param>
        /// <returns></returns>
        private bool UploadFileStatusHandler_Pre(bool isBackup, string filePath, long FileSizeLimit, string FileExtLimit)
        {
            // Returns false when the file should not be uploaded. The first checks read lasterror,
            // a field set by earlier operations: "224", "NOT_EXIST" and "221" refuse at once.
            // "218" also deletes the parent folder's mirror entry, sets its PRESENTATION to "0"
            // and, for backups, calls PCFolderNotExist when CheckPCFolder returns false.
            bool bIsOK = true;

            //如果是檔案過大沒被scan過則不繼續執行
            if (lasterror == "224")
            {
                bIsOK = false;
            }
            else if (lasterror == "NOT_EXIST")
            {//虛擬檔情形
                bIsOK = false;
            }
            else if (lasterror == "221")
            {
                bIsOK = false;
            }
            else if (lasterror == "218")
            {
                deleteMirror(FSIO_GetFItemParentFolderPath(filePath));
                setMirrorValue("PRESENTATION", FSIO_GetFItemParentFolderPath(filePath), "0");
                if (isBackup) { if (!CheckPCFolder()) { PCFolderNotExist(); } }

                bIsOK = false;
            }


            // The limit checks run after the lasterror checks in every case. The size and
            // extension checks are exclusive, but the uploadable-extension test is separate, so
            // one file can get both a "-221:" or "-100" entry and a "-400" entry. The problem type
            // follows isBackup.
            long ifilesize = getFileSize(filePath);
            if (FileSizeLimit > 0 && ifilesize > FileSizeLimit)
            {
                bIsOK = false;
                logger.debugLog("INFO", "uploadFolder upload File pass(1), fileSize>" + FileSizeLimit + "   Path:" + filePath);
                if (isBackup)
                {
                    updateProblemFileList(filePath, "-221:" + FileSizeLimit, ProblemFilesType.backup);
                }
                else
                {
                    updateProblemFileList(filePath, "-221:" + FileSizeLimit, ProblemFilesType.sync_scan_local);
                }
            }
            else if (!IsFileExtCanSync(filePath, FileExtLimit))
            {
                bIsOK = false;
                if (isBackup)
                {
                    logger.debugLog("INFO", "Backup uploadFolder upload File pass(1), FileExtLimit:" + FileExtLimit + "   Path:" + filePath);
                    updateProblemFileList(filePath, "-100", ProblemFilesType.backup);
                }
                else
                {
                    logger.debugLog("INFO", "scanAFolder uploadFolder upload File pass(1), FileExtLimit:" + FileExtLimit + "   Path:" + filePath);
                    updateProblemFileList(filePath, "-100", ProblemFilesType.sync_scan_local);
                }
            }

            if (!Is_UploadableFileExtension(filePath))
            {
                if (isBackup)
                {
                    updateProblemFileList(filePath, "-400", ProblemFilesType.backup);
                }
                else
                {
                    updateProblemFileList(filePath, "-400", ProblemFilesType.sync_scan_local);
                }
                logger.debugLog("INFO", "uploadFile not upload by UploadableFileExtension rule:" + filePath);
                bIsOK = false;
            }

            return bIsOK;

        }

        private bool UploadFileStatusHandler_After(uploadFile_Return ufr)
        {
            // Returns false for the statuses after which no further attempt is made: 221, -400,
            // and -999, which is also the value the callers seed before their retry loops. Every
            // other status returns true, including those that Risk then handles.
            bool bIsOK = true;

            if (ufr.Status == 221)
            {
                bIsOK = false;
            }

            if (ufr.Status == -400)
            {
                bIsOK = false;
            }

            if (ufr.Status == -999)
            {
                bIsOK = false;
            }

            return bIsOK;

        }

        private bool UploadFileStatusHandler_Risk(uploadFile_Return ufr, bool isbackup, string filePath)
        {
            // Statuses 550 to 553 each record "-" plus the status plus "U" (551 gives "-551U"),
            // set the file's presentation to "500", log an error event and return false. 550 is
            // logged as VirusFileSyncError and the other three as RiskFileSyncError. Any other
            // status returns true.
            bool bIsOK = true;

            if (ufr.Status == 550)
            {
                bIsOK = false;
                if (isbackup)
                {
                    updateProblemFileList(filePath, "-550U", ProblemFilesType.backup);
                }
                else
                {
                    updateProblemFileList(filePath, "-550U", ProblemFilesType.sync_scan_local);
                }

                setPresentation(filePath, "500", isbackup);
                logger.Log_ErrorEvent(LogHandler.ErrorEvent_Type.VirusFileSyncError, "File is isinfected upload pass: " + filePath);
            }
            else if (ufr.Status == 551)
            {
                bIsOK = false;
                if (isbackup)
                {
                    updateProblemFileList(filePath, "-551U", ProblemFilesType.backup);
                }
                else
                {
                    updateProblemFileList(filePath, "-551U", ProblemFilesType.sync_scan_local);
                }

                setPresentation(filePath, "500", isbackup);
                logger.Log_ErrorEvent(LogHandler.ErrorEvent_Type.RiskFileSyncError, "File is Privacy risk upload pass: " + filePath);
            }
            else if (ufr.Status == 552)
            {
                bIsOK = false;
                if (isbackup)
                {
                    updateProblemFileList(filePath, "-552U", ProblemFilesType.backup);
                }
                else
                {
                    updateProblemFileList(filePath, "-552U", ProblemFilesType.sync_scan_local);
                }

                setPresentation(filePath, "500", isbackup);
                logger.Log_ErrorEvent(LogHandler.ErrorEvent_Type.RiskFileSyncError, "File is VIRUS_SCAN_ERROR: " + filePath);
            }
            else if (ufr.Status == 553)
            {
                bIsOK = false;
                if (isbackup)
                {
                    updateProblemFileList(filePath, "-553U", ProblemFilesType.backup);
                }
                else
                {
                    updateProblemFileList(filePath, "-553U", ProblemFilesType.sync_scan_local);
                }

                setPresentation(filePath, "500", isbackup);
                logger.Log_ErrorEvent(LogHandler.ErrorEvent_Type.RiskFileSyncError, "File is PRIVACY_SCAN_ERROR: " + filePath);
            }
            return bIsOK;

        }

        private bool ClearErrorFitemInFolder(string folderPath, bool isFirst)
        {
            // When the registry counter from getB64FnameCheck is above 9, the whole cleanup is
            // skipped and true is returned without scanning. Otherwise the file pass and the
            // folder pass each run in their own try block, so an error in one still lets the other
            // run.
            bool bIsOK = false; // 有發現錯誤檔名
            if (getB64FnameCheck() > 9) { return true; }

            try
            {
                if (ClearErrorInFolder_File(folderPath)) { bIsOK = true; }
            }
            catch (Exception ef)
            {
                logger.debugLog("ERROR", "ClearErrorFitemInFolder fi Err:" + folderPath + ", Error:" + ef.Message);
            }

            try
            {
                if (ClearErrorInFolder_Folder(folderPath)) { bIsOK = true; }
            }
            catch (Exception ef)
            {
                logger.debugLog("ERROR", "ClearErrorFitemInFolder fo Err:" + folderPath + ", Error:" + ef.Message);
            }

            if (bIsOK) { logger.debugLog("INFO", "ClearErrorFitemInFolder end with error find:" + folderPath); }
            // Only the top-level call, where isFirst is true, calls setB64FnameCheck. The
            // recursive calls from ClearErrorInFolder_Folder pass false.
            if (isFirst) { setB64FnameCheck(); }

            return bIsOK;
        }

        private bool ClearErrorInFolder_File(string folderPath)
        {
            bool bIsOK = false;
            // Each file name is decoded once, and the result is decoded a second time, with
            // SimpleBase64. Every non-empty result is checked as a possible original name among
            // the files of the same folder. A decode error is logged, and any result already
            // produced is still used.
            string[] subFiles = SystemIODirectoryGetFiles(folderPath, "*.*");
            for (int i = 0; i < subFiles.Length; i++)
            {
                string fname1 = ""; long fsize1 = 0;
                string DeB64fname1 = "";
                string DeB64fname2 = "";

                try
                {
                    var fi1 = new System.IO.FileInfo(subFiles[i]);
                    fname1 = fi1.Name; fsize1 = fi1.Length;
                    DeB64fname1 = Obsaza.Utility.SimpleBase64.Decode(fname1);
                    DeB64fname2 = Obsaza.Utility.SimpleBase64.Decode(DeB64fname1);
                }
                catch (Exception ef)
                {
                    logger.debugLog("ERROR", "ClearErrorInFolder_File fo Err1:" + folderPath + ", Error:" + ef.Message);
                }

                if (!String.IsNullOrEmpty(DeB64fname1))
                {
                    ClearErrorInFolder_File_Action(folderPath, subFiles[i], DeB64fname1, fsize1);
                }

                if (!String.IsNullOrEmpty(DeB64fname2))
                {
                    ClearErrorInFolder_File_Action(folderPath, subFiles[i], DeB64fname2, fsize1);
                }

            }//subFilesfor

            return bIsOK;
        }

        /// <summary>
        /// 執行清除動作
        /// </summary>
        /// <param name="folderPath"></param>
        /// <param name="filePath"></param>
        /// <param name="DeB64fname"></param>
        /// <param name="fsize1"></param>
        /// <returns></returns>
        private bool ClearErrorInFolder_File_Action(string folderPath, string filePath, string DeB64fname, long fsize1)
        {
            bool bIsdelete = true;
            string fname2 = ""; long fsize2 = 0;

            // The decoded name is used as the search pattern, and each result's name is then
            // compared exactly with it before anything else is checked.
            string[] sFiles2 = SystemIODirectoryGetFiles(folderPath, DeB64fname);
            if (sFiles2.Length != 0)
            {
                for (int j = 0; j < sFiles2.Length; j++)
                {
                    try
                    {
                        var fi2 = new System.IO.FileInfo(sFiles2[j]);
                        fname2 = fi2.Name; fsize2 = fi2.Length;

                        //20151120 - 先判斷檔名 
                        if (DeB64fname == fname2)
                        {
                            logger.debugLog("INFO", "ClearErrorInFolder_File had same name:" + folderPath);
                            string originalFileId = getMirrorValue("FILE_ID", filePath);
                            string sFilesFileId = getMirrorValue("FILE_ID", sFiles2[j]);
                            logger.debugLog("INFO", "ClearErrorInFolder_File :" + folderPath + "  oid:" + originalFileId + "  bid:" + sFilesFileId);
                            logger.debugLog("INFO", "ClearErrorInFolder_File :" + folderPath + "  fsize1:" + fsize1 + "  fsize2:" + fsize2);

                            // A match counts as a duplicate when both paths have the same
                            // non-empty FILE_ID in the mirror. The encoded-name file, not the
                            // match, is deleted to the recycle bin, after nowLocalDeletePath and
                            // DeleteFitemChangeMirrorValue are set for it. With
                            // ClearErrorFileInFolder_Bool false, only the log line is written.
                            if (originalFileId == sFilesFileId && !String.IsNullOrEmpty(originalFileId))
                            {

                                if (ClearErrorFileInFolder_Bool)
                                {
                                    nowLocalDeletePath = filePath;
                                    DeleteFitemChangeMirrorValue(true, filePath, "ClearErrorInFolder_File");
                                    Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(filePath,
                                     Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs,
                                     Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin);
                                }
                                logger.debugLog("INFO", "B64FILENAMEERR Delete File same id:" + ClearErrorFileInFolder_Bool.ToString() + " - " + filePath + "(original file:" + fname2 + ")");

                                bIsdelete = true;
                                break;

                            }
                            else
                            {
                                //相同檔名不同FileId(可能是新檔) 繼續確認檔案長度
                                string hash1 = fsize1 == fsize2 ? GetFileHash(filePath) : "";
                                if (!String.IsNullOrEmpty(hash1) && hash1 == GetFileHash(sFiles2[j]))
                                {
                                    if (ClearErrorFileInFolder_Bool)
                                    {
                                        Microsoft.VisualBasic.FileIO.FileSystem.DeleteFile(filePath,
                                         Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs,
                                         Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin);
                                    }
                                    logger.debugLog("INFO", "B64FILENAMEERR Delete File same size,Hash:" + ClearErrorFileInFolder_Bool.ToString() + " - " + filePath + "(original file:" + fname2 + ")");

                                    bIsdelete = true;
                                    break;
                                }
                            }
                        }

                    }
                    catch (Exception ef)
                    {
                        // Errors for one candidate, including a file that cannot be opened for
                        // hashing, are logged, and the loop goes on with the next candidate.
                        logger.debugLog("ERROR", "ClearErrorInFolder_File fo Err2:" + folderPath + ", Error:" + ef.Message);
                    }

                }//sFiles2for

            }
            return bIsdelete;
        }

        private string GetFileHash(string filePath)
        {
            string filehash = "";
            // The two-argument FileStream constructor asks for read/write access. An exception
            // while opening is thrown before the try block and reaches the caller.
            System.IO.FileStream fileIN_TS = new System.IO.FileStream(filePath, System.IO.FileMode.Open);

            try
            {
                System.Security.Cryptography.SHA512Managed SHA512 = new System.Security.Cryptography.SHA512Managed();
                // The digest is written as lowercase hex with BitConverter's dashes removed,
                // giving 128 characters for SHA-512.
                filehash = BitConverter.ToString(SHA512.ComputeHash(fileIN_TS)).Replace("-", "").ToLower();
            }
            catch (Exception ex)
            {
                // A failure whose message contains " FIPS " gets an extra log line. On any failure
                // the hash is returned as "", which callers treat as no match.
                if (ex.Message.IndexOf(" FIPS ") > 0)
                {
                    logger.debugLog("INFO", "GetFileHash - SHA512 Error FIPS - Pass checksum check!");
                }

                filehash = "";
                logger.debugLog("INFO", "GetFileHash - SHA512 Error So Pass SHA512:" + ex.Message);
            }

            try
            {
                // Closing runs in its own try, so a close error is only logged and the hash
                // already computed is still returned.
                fileIN_TS.Close();
                fileIN_TS.Dispose();
                fileIN_TS = null;
            }
            catch (Exception ex) { logger.debugLog("INFO", "GetFileHash - close:" + filePath + "  Err:" + ex.Message); }


            return filehash;
        }

        private bool ClearErrorInFolder_Folder(string folderPath)
        {
            // For each subfolder the cleanup first recurses into it with isFirst false, so nested
            // levels are handled before this one. It then decodes the subfolder's name and looks
            // for a sibling whose name is exactly the decoded text.
            bool bIsOK = false;
            string[] subFolders = SystemIODirectoryGetDirectories(folderPath, "*");
            for (int i = 0; i < subFolders.Length; i++)
            {
                string dname1 = "";
                string DeB64dname1 = "";
                ClearErrorFitemInFolder(subFolders[i], false);

                try
                {
                    DeB64dname1 = Obsaza.Utility.SimpleBase64.Decode(new System.IO.DirectoryInfo(subFolders[i]).Name);
                }
                catch (Exception ef)
                {
                    logger.debugLog("ERROR", "ClearErrorInFolder_Folder fo Err1:" + folderPath + ", Error:" + ef.Message);
                }

                if (!String.IsNullOrEmpty(DeB64dname1))
                {
                    string[] sFolders2 = SystemIODirectoryGetDirectories(folderPath, DeB64dname1);
                    if (sFolders2.Length != 0)
                    {
                        for (int j = 0; j < sFolders2.Length; j++)
                        {
                            try
                            {
                                dname1 = new System.IO.DirectoryInfo(sFolders2[j]).Name;
                                if (DeB64dname1 == dname1)
                                {
                                    //20130429 add mirror check
                                    string oriFolderId = getMirrorValue("FOLDER_ID", subFolders[i]);
                                    string targetFolderId = getMirrorValue("FOLDER_ID", sFolders2[j]);

                                    // A sibling counts as the original only when both folders have
                                    // the same non-empty FOLDER_ID in the mirror. The encoded-name
                                    // folder is then deleted to the recycle bin if
                                    // ClearErrorFileInFolder_Bool allows, after its mirror state
                                    // is updated. The first match ends the search for that
                                    // subfolder.
                                    if (oriFolderId == targetFolderId && !String.IsNullOrEmpty(oriFolderId))
                                    {
                                        if (ClearErrorFileInFolder_Bool)
                                        {
                                            nowLocalDeletePath = subFolders[i];
                                            DeleteFitemChangeMirrorValue(false, subFolders[i], "ClearErrorInFolder_Folder");
                                            Microsoft.VisualBasic.FileIO.FileSystem.DeleteDirectory(subFolders[i],
                                            Microsoft.VisualBasic.FileIO.UIOption.OnlyErrorDialogs,
                                            Microsoft.VisualBasic.FileIO.RecycleOption.SendToRecycleBin);
                                        }
                                        logger.debugLog("INFO", "B64FILENAMEERR Delete Folder:" + ClearErrorFileInFolder_Bool.ToString() + " - " + subFolders[i] + "(original file:" + dname1 + ")");
                                        bIsOK = true;
                                        break;
                                    }
                                }

                            }
                            catch (Exception ef)
                            {
                                logger.debugLog("ERROR", "ClearErrorInFolder_Folder fo Err2:" + folderPath + ", Error:" + ef.Message);
                            }

                        }//sFolders2for

                    }
                }
            }//subFolders

            return bIsOK;
        }

        private int getB64FnameCheck()
        {
            // The counter is kept per user under a registry path built from userID, with a
            // separate value name when isPrivate is set.
            string regKey = "B64FCheck";
            if (this.isPrivate) { regKey = "B64FCheckP"; }

            int iRetVal = 0;
            if (this.userID != null && this.userID != "")
            {
                try
                {
                    // A missing value gives the default 0. A value that is not a boxed int makes
                    // the cast throw, and that error, like any other here, is logged and also
                    // leaves 0, as does a null or empty userID. A result of 0 lets the cleanup in
                    // ClearErrorFitemInFolder run.
                    Microsoft.Win32.RegistryKey HKCU = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + this.userID), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree);
                    iRetVal = (int)HKCU.GetValue(regKey, 0);
                    HKCU.Close();
                }
                catch (Exception ex) { logger.debugLog("ERROR", "getB64FnameCheck error, message = " + ex.Message + ", stack trace = " + ex.StackTrace); }
            }
            else
            {
                logger.debugLog("ERROR", "getB64FnameCheck error, userID is Null");
            }
            return iRetVal;
        }
    }
}
