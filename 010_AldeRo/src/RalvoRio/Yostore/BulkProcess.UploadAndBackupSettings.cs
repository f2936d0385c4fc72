/*
 * Checks whether a file's extension may be uploaded, and wraps each upload call with history
 * logging and cleanup of its buffer file. It also sends queued big-packer share messages: for each
 * outbox entry marked for presentation, it reads the message's .info XML and asks the relay
 * service for share codes. It writes the share link and file list back into that XML, then queues
 * one notification mail per recipient and one summary mail to the sender. The other methods read
 * or write single backup flags and the computer nickname in the current-user registry, each
 * opening a key, touching one value and closing it. Most of them swallow exceptions and return a
 * default.
 */
using System;
using System.IO;
using Obsaza.Utility;
using System.Xml;
using System.Text;
using System.Runtime.InteropServices;
using System.Collections.Generic;
using Microsoft.Win32;

namespace RalvoRio.Yostore
{
    partial class BulkProcess
    {

        /// <summary>
        /// Decides by extension alone. The filter applies only when UploadableFileExtension_ON is
        /// set and the path has a dot after its first character; otherwise, or on any exception,
        /// the file counts as uploadable. When the filter applies and both lists are empty, the
        /// result stays false.
        /// </summary>
        private bool Is_UploadableFileExtension(string filepath)
        {
            bool OK = false;
            try
            {
                if (UploadableFileExtension_ON)
                {
                    if (filepath.IndexOf(".") > 0)
                    {
                        string fileExt = "";
                        // The extension is everything after the last dot of the whole path,
                        // lowercased; the list is lowercased at comparison too, so matching
                        // ignores case.
                        fileExt = filepath.Substring(filepath.LastIndexOf(".") + 1).ToLower();

                        // Commas on both sides make the search match only a whole list entry:
                        // "doc" becomes ",doc,", which is found in ",pdf,doc," but not in
                        // ",docx,".
                        fileExt = "," + fileExt + ",";

                        // The blacklist takes priority: when it is set, the whitelist is never
                        // consulted, and any extension not on the blacklist passes.
                        if (!string.IsNullOrEmpty(this.UploadableFileExtension_BlackList))
                        {
                            OK = true;
                            if (("," + this.UploadableFileExtension_BlackList + ",").ToLower().IndexOf(fileExt) >= 0)
                            {
                                OK = false;
                            }
                        }
                        else if (!string.IsNullOrEmpty(this.UploadableFileExtension_WhiteList))
                        {
                            // The whitelist is used only when the blacklist is empty, and it
                            // rejects everything it does not name.
                            OK = false;
                            if (("," + this.UploadableFileExtension_WhiteList + ",").ToLower().IndexOf(fileExt) >= 0)
                            {
                                OK = true;
                            }
                        }
                    }
                    else
                    {
                        OK = true;
                    }
                }
                else
                {
                    OK = true;
                }
            }
            catch
            {
                OK = true;
            }
            return OK;
        }

        /// <summary>
        /// Gives uploadFile_O a new GUID-named .buffer path under uploadTempPath, so every call
        /// gets its own buffer file. Status 0 and -1000 both count as success and are written to
        /// the history log under "upload:" plus the path. An exception becomes status -999 with
        /// UpoadOK false.
        /// </summary>
        public uploadFile_Return uploadFile(string fileFullPath, string parentFolderID, bool isBackup, bool computeStat, bool lastFile, bool isTriggered)
        {
            uploadFile_Return r = new uploadFile_Return();
            string tempFilePath = this.uploadTempPath + "\\" + System.Guid.NewGuid().ToString() + ".buffer";
            try
            {
                r.Status = uploadFile_O(fileFullPath, parentFolderID, isBackup, computeStat, lastFile, isTriggered, tempFilePath);
                if (r.Status == 0 || r.Status == -1000)
                {
                    logger.addHistory("upload:" + fileFullPath, "OK", isBackup);
                    r.UpoadOK = true;
                }
                else
                {
                    r.UpoadOK = false;
                }
            }
            catch
            {
                r.Status = -999;
                r.UpoadOK = false;
            }
            // This delete runs outside the first try, so the buffer file is removed after failures
            // as well. A failed delete is ignored and does not change the returned status.
            try
            {
                System.IO.File.Delete(tempFilePath);
            }
            catch { }
            return r;
        }

        /// <summary>
        /// Prefers the ComputerNickname value from the user's BackupSetting key. It falls back to
        /// Environment.MachineName when that value is absent or reading the key throws.
        /// </summary>
        private string getMachineName()
        {
            try
            {
                RegistryKey r = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\BackupSetting"));
                string name = (string)r.GetValue("ComputerNickname");
                r.Close();
                if (name == null)
                {
                    return System.Environment.MachineName;
                }
                else
                {
                    return name;
                }
            }
            catch
            {
                return System.Environment.MachineName;
            }
        }

        /// <summary>
        /// Posts fileID to the relay's setclientunrecoverablefiles endpoint. The userid element is
        /// inUserId, or this.userID when inUserId is empty or equal to it; the two branches differ
        /// only in that element. The ID is then looked up in lostFileList, and every failure is
        /// swallowed.
        /// </summary>
        private void setClientUnrecoverableFile(string fileID, bool isBackup, string inUserId)
        {
            try
            {
                string parameters = "";

                if (string.IsNullOrEmpty(inUserId) || inUserId == this.userID)
                {
                    parameters +=
                        "<setclientunrecoverablefiles>" +
                        "<token>" + this.tokenString + "</token>" +
                        "<userid>" + this.userID + "</userid>" +
                        "<fileid>" + fileID + "</fileid>" +
                        "</setclientunrecoverablefiles>";
                }
                else
                {
                    parameters +=
                        "<setclientunrecoverablefiles>" +
                        "<token>" + this.tokenString + "</token>" +
                        "<userid>" + inUserId + "</userid>" +
                        "<fileid>" + fileID + "</fileid>" +
                        "</setclientunrecoverablefiles>";
                }
                postData(SURL1.infoRelayURL + "/file/setclientunrecoverablefiles/", parameters, isBackup);

                foreach (string lostfile in this.lostFileList)
                {
                    if (lostfile == fileID)
                    {
                        this.lostFileList.Remove(fileID);
                    }
                }
            }
            catch { }
        }

        /// <summary>
        /// Works through the big-packer outbox. Each message whose url element is still empty gets
        /// share codes for its file and data folder, a link built from the folder share, and a
        /// rewritten files list. A type 48 mail goes to every recipient, then a type 49 summary
        /// goes to the sender. Full success removes the outbox entry, saves the .info file and
        /// shows MSG1. A failed share or mail request writes "FAIL" into url and saves the file, so
        /// the url check skips that message on later calls. Other exceptions skip only the current
        /// message.
        /// </summary>
        public void processBigPacker()
        {
            XmlDocument info;
            XmlNodeList messageDetail;
            string result;
            string fileContent = "";
            string param;
            // The outbox entries are the subkey names under the user's BigPacker\Outbox key. The
            // same names are folders under ApplicationData\WebStorage\<userID>\BigPacker.
            RegistryKey r = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\ECAREME\\OmniStore\\YoStore\\" + userID + "\\BigPacker\\Outbox"));
            string[] messageList = new string[0];
            messageList = r.GetSubKeyNames();
            r.Close();
            r = null;
            for (int i = 0; i < messageList.Length; i++)
            {
                // msgID is the message folder's full path, not the bare entry name. Its
                // PRESENTATION mirror value must be "1", or the entry is passed over untouched.
                string msgID = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\\WebStorage\\" + userID + "\\BigPacker\\" + messageList[i];
                if (getMirrorValue("PRESENTATION", msgID) == "1")
                {
                    try
                    {
                        // Despite its name, fileContent holds the path of the message's .info XML.
                        // That file is both loaded here and overwritten at each exit below.
                        fileContent = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\\WebStorage\\" + userID + "\\BigPacker\\" + messageList[i] + ".info";
                        info = new XmlDocument();
                        // With no resolver, loading this file does not fetch any external resource
                        // it references.
                        info.XmlResolver = null;
                        info.Load(fileContent);

                        // The root must be a message element with sender, subject, recipient,
                        // body, password and url children, plus idinfo, parent and files used
                        // below. A missing child throws, and the catch moves on to the next entry.
                        messageDetail = info.SelectNodes("message");
                        string sender = messageDetail.Item(0).SelectNodes("sender").Item(0).InnerText;
                        string subject = messageDetail.Item(0).SelectNodes("subject").Item(0).InnerText;
                        string recipient = messageDetail.Item(0).SelectNodes("recipient").Item(0).InnerText;
                        string body = messageDetail.Item(0).SelectNodes("body").Item(0).InnerText;
                        string password = messageDetail.Item(0).SelectNodes("password").Item(0).InnerText;
                        string URL = messageDetail.Item(0).SelectNodes("url").Item(0).InnerText;
                        string shareId = "";
                        // Only a message whose url is empty is sent; one already holding a link or
                        // "FAIL" is read but left unchanged.
                        if (URL == "")
                        {
                            string passwordToken = "";
                            if (password != "")
                            {
                                // The password element is added to the share-code requests only
                                // when the message carries a password.
                                passwordToken = "<password>" + password + "</password>";
                            }
                            string folderID = getMirrorValue("FOLDER_ID", System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\\WebStorage\\" + userID + "\\BigPacker\\" + messageList[i] + "\\BigPackerData");
                            string fileID = getMirrorValue("FILE_ID", fileContent);
                            // An empty folder or file ID from the mirror stops this call's loop,
                            // so this entry and all later ones are left in the outbox.
                            if (folderID == "")
                            {
                                break;
                            }
                            if (fileID == "")
                            {
                                break;
                            }
                            // Both requests use actiontype 0, the first for the file (entrytype 1)
                            // and the second for the data folder (entrytype 0). Only the second
                            // response stays in result and is parsed and checked.
                            param = "<getsharecode><token>" + this.tokenString + "</token><scrip>" + this.etagString + "</scrip><userid>" + this.userID + "</userid><entrytype>1</entrytype><entryid>" + fileID + "</entryid>" + passwordToken + "<actiontype>0</actiontype></getsharecode>";
                            result = postData(SURL1.infoRelayURL + "/fsentry/getsharecode/", param, true);
                            param = "<getsharecode><token>" + this.tokenString + "</token><scrip>" + this.etagString + "</scrip><userid>" + this.userID + "</userid><entrytype>0</entrytype><entryid>" + folderID + "</entryid>" + passwordToken + "<actiontype>0</actiontype></getsharecode>";
                            result = postData(SURL1.infoRelayURL + "/fsentry/getsharecode/", param, true);

                            XmlDocument sharexml = new XmlDocument();
                            sharexml.XmlResolver = null;
                            sharexml.LoadXml(result);
                            if (result.IndexOf("<status>0</status>") == -1)
                            {
                                messageDetail.Item(0).SelectNodes("url").Item(0).InnerText = "FAIL";
                                StreamWriter s = new StreamWriter(fileContent, false);
                                s.Write(info.InnerXml);
                                s.Close();
                                break;
                            }
                            else
                            {
                                XmlNodeList getsharecode = sharexml.SelectNodes("getsharecode");
                                string shareForAdmin = getsharecode.Item(0).SelectNodes("uri").Item(0).InnerText;

                                string passwordIsNeeded = getsharecode.Item(0).SelectNodes("ispasswordneeded").Item(0).InnerText;
                                // Normalises the server flag so it can be compared with the
                                // message password: "0" becomes empty, and anything else becomes
                                // the message password when one is set.
                                if (passwordIsNeeded == "0")
                                {
                                    passwordIsNeeded = "";
                                }
                                else
                                {
                                    if (password != "")
                                    {
                                        passwordIsNeeded = password;
                                    }
                                }
                                // A mismatch re-requests the folder code with actiontype 2.
                                // Message password "abc" with flag "0" gives "abc" != "", so it
                                // re-requests; no password with flag "1" keeps "1" != "", so it
                                // re-requests too. "abc" with "1", or no password with "0", keeps
                                // the first uri.
                                if (password != passwordIsNeeded)
                                {
                                    param = "<getsharecode><token>" + this.tokenString + "</token><scrip>" + this.etagString + "</scrip><userid>" + this.userID + "</userid><entrytype>0</entrytype><entryid>" + folderID + "</entryid>" + passwordToken + "<actiontype>2</actiontype></getsharecode>";
                                    result = postData(SURL1.infoRelayURL + "/fsentry/getsharecode/", param, true);

                                    sharexml = new XmlDocument();
                                    sharexml.XmlResolver = null;
                                    sharexml.LoadXml(result);
                                    if (result.IndexOf("<status>0</status>") == -1)
                                    {
                                        messageDetail.Item(0).SelectNodes("url").Item(0).InnerText = "FAIL";
                                        StreamWriter s = new StreamWriter(fileContent, false);
                                        s.Write(info.InnerXml);
                                        s.Close();
                                        break;
                                    }
                                    shareForAdmin = sharexml.SelectNodes("getsharecode").Item(0).SelectNodes("uri").Item(0).InnerText;
                                }
                                // The link combines the share uri, with its short-link prefix
                                // removed, and the mirror FILE_ID of the .info file.
                                URL = "http://www.filesharing.example/navigate/bigpacker/?u=" + shareForAdmin.Replace("http://short.example/", "") + "&fid=" + getMirrorValue("FILE_ID", fileContent);
                                Encoding AE = Encoding.UTF8;

                                byte[] clientKeyHEX;
                                // Chooses one of four base64-encoded client keys from the values
                                // GetSID returns, with the last as the default.
                                if (GetSID(false) == "10001")
                                {
                                    clientKeyHEX = Convert.FromBase64String("CLIENT_KEY_1_BASE64");
                                }
                                else if (GetSID(true) == "10010")
                                {
                                    clientKeyHEX = Convert.FromBase64String("CLIENT_KEY_2_BASE64");
                                }
                                else if (GetSID(true) == "54591413")
                                {
                                    clientKeyHEX = Convert.FromBase64String("CLIENT_KEY_3_BASE64");
                                }
                                else
                                {
                                    clientKeyHEX = Convert.FromBase64String("CLIENT_KEY_DEFAULT_BASE64");
                                }

                                byte[] iv = { 1, 2, 3, 4, 5, 6, 7, 8 };

                                // The user's password is lowercased, UTF-8 encoded, encrypted with
                                // Des3EncodeECB using the chosen key and the fixed iv, then base64
                                // encoded. It travels as symmetrypwd in every enqueuemail request
                                // below.
                                byte[] encryptionByte = AE.GetBytes(userPassword.ToLower());
                                string symmetryPassword = Convert.ToBase64String(Obsaza.Utility.Des3.Des3EncodeECB(clientKeyHEX, iv, encryptionByte));

                                // These changes are made only in memory; they reach the .info file
                                // when it is saved at success or at a failure exit. idinfo is
                                // always written as the empty shareId.
                                messageDetail.Item(0).SelectNodes("url").Item(0).InnerText = URL;
                                messageDetail.Item(0).SelectNodes("idinfo").Item(0).InnerText = shareId;
                                messageDetail.Item(0).SelectNodes("parent").Item(0).InnerText = getMirrorValue("FOLDER_ID", SystemIODirectoryGetName(fileContent));
                                string toParameter = "";
                                // Recipients are split on commas with no trimming, and each piece
                                // gets its own mail.
                                string[] receiver = recipient.Split(new char[] { ',' });
                                string[] bigPackerFilesList = System.IO.Directory.GetFiles(msgID + "\\BigPackerData");
                                string bigPackerFiles = "";
                                // The summary names at most the first five files, joined with ",
                                // ". Seven files give "a, b, c, d, e...", and exactly five also
                                // get "..." because the test is >= 5.
                                for (int j = 0; j < bigPackerFilesList.Length; j++)
                                {
                                    if (bigPackerFiles == "")
                                    {
                                        bigPackerFiles = System.IO.Path.GetFileName(bigPackerFilesList[j]);
                                    }
                                    else
                                    {
                                        bigPackerFiles += ", " + System.IO.Path.GetFileName(bigPackerFilesList[j]);
                                    }
                                    if (j == 4)
                                    {
                                        break;
                                    }
                                }
                                if (bigPackerFilesList.Length >= 5)
                                {
                                    bigPackerFiles = bigPackerFiles + "...";
                                }

                                string bigPackerFiles2 = "";
                                // Unlike the summary, the files element lists every file in
                                // BigPackerData. Each entry has its SimpleBase64 name, its mirror
                                // FILE_ID and its size in bytes (0 when unreadable, see
                                // getFileSize).
                                for (int j = 0; j < bigPackerFilesList.Length; j++)
                                {
                                    bigPackerFiles2 += "<file>" +
                                                        "<name>" + Obsaza.Utility.SimpleBase64.Encode(System.IO.Path.GetFileName(bigPackerFilesList[j])) + "</name>" +
                                                        "<id>" + getMirrorValue("FILE_ID", bigPackerFilesList[j]) + "</id>" +
                                                        "<size>" + getFileSize(bigPackerFilesList[j]) + "</size>" +
                                                    "</file>";
                                }
                                messageDetail.Item(0).SelectNodes("files").Item(0).InnerXml = bigPackerFiles2;
                                for (int j = 0; j < receiver.Length; j++)
                                {
                                    // The static Folder fields fileList, sizeInBytes and
                                    // totalCount are cleared before each round of Folder.Count and
                                    // Folder.Size calls on the data folder.
                                    Obsaza.Utility.Folder.fileList = "";
                                    Obsaza.Utility.Folder.sizeInBytes = 0;
                                    Obsaza.Utility.Folder.totalCount = 0;
                                    // Each recipient's link ends with its 1-based position, so the
                                    // second recipient gets "&rid=2". The subject is decoded from
                                    // SimpleBase64, the body is passed as stored after "*b64*",
                                    // and the total size is formatted by SizeStrFromLength.
                                    toParameter = "l=" + this.userLanguage + "&t=48&se=" + sender + "&fc=" + Obsaza.Utility.Folder.Count(msgID + "\\BigPackerData", true) + "&fn=*b64*" + Obsaza.Utility.SimpleBase64.Encode(bigPackerFiles) + "&fs=" + SizeStrFromLength(Convert.ToInt64(Obsaza.Utility.Folder.Size(msgID + "\\BigPackerData", true))) + "&fd=*b64*" + Obsaza.Utility.SimpleBase64.Encode(URL + "&rid=" + (j + 1).ToString()) + "&esj=" + Obsaza.Utility.SimpleBase64.Decode(subject) + "&msg=*b64*" + body;
                                    // Only "&" is escaped, which lets the query-style string sit
                                    // inside the parameters element of the request XML.
                                    toParameter = toParameter.Replace("&", "&amp;");
                                    param = "<?xml version=\"1.0\" encoding=\"utf-8\"?><enqueuemail><userid>" + userID + "</userid><symmetrypwd>" + symmetryPassword + "</symmetrypwd><serviceid>1</serviceid><sender>" + sender + "</sender><receiver>" + receiver[j] + "</receiver><type>48</type><parameters>" + toParameter + "</parameters></enqueuemail>";
                                    result = postData(servicePortalURL + "/util/enqueuemail/", param, true);
                                    // The first recipient whose mail is refused marks the message
                                    // FAIL, shows MSG2 with the subject and saves the .info. The
                                    // return then ends the whole method, so later outbox entries
                                    // wait for another call.
                                    if (result.IndexOf("<status>0</status>") == -1)
                                    {
                                        messageDetail.Item(0).SelectNodes("url").Item(0).InnerText = "FAIL";
                                        sendBubbleMessage(MSG2.Replace("%value1%", Obsaza.Utility.SimpleBase64.Decode(subject)));
                                        StreamWriter s = new StreamWriter(fileContent, false);
                                        s.Write(info.InnerXml);
                                        s.Close();
                                        return;
                                    }
                                    XmlDocument enqueuemail = new XmlDocument();
                                    enqueuemail.XmlResolver = null;
                                    enqueuemail.LoadXml(result);
                                    XmlNodeList enqueuemailResponse = enqueuemail.SelectNodes("enqueuemail");
                                }
                                Obsaza.Utility.Folder.fileList = "";
                                Obsaza.Utility.Folder.sizeInBytes = 0;
                                Obsaza.Utility.Folder.totalCount = 0;
                                // Runs only after every recipient's mail was accepted. The type 49
                                // mail carries the whole recipient list and rid=0, and is
                                // addressed to the sender.
                                toParameter = "l=" + this.userLanguage + "&t=49&es=" + recipient + "&sj=" + Obsaza.Utility.SimpleBase64.Decode(subject) + "&fl=*b64*" + Obsaza.Utility.SimpleBase64.Encode(bigPackerFiles) + "&fs=" + SizeStrFromLength(Convert.ToInt64(Obsaza.Utility.Folder.Size(msgID + "\\BigPackerData", true))) + "&fd=*b64*" + Obsaza.Utility.SimpleBase64.Encode(URL + "&rid=0") + "&msg=*b64*" + body;
                                toParameter = toParameter.Replace("&", "&amp;");
                                param = "<?xml version=\"1.0\" encoding=\"utf-8\"?><enqueuemail><userid>" + userID + "</userid><symmetrypwd>" + symmetryPassword + "</symmetrypwd><serviceid>1</serviceid><sender>" + sender + "</sender><receiver>" + sender + "</receiver><type>49</type><parameters>" + toParameter + "</parameters></enqueuemail>";
                                result = postData(servicePortalURL + "/util/enqueuemail/", param, true);
                                if (result.IndexOf("<status>0</status>") == -1)
                                {
                                    messageDetail.Item(0).SelectNodes("url").Item(0).InnerText = "FAIL";
                                    sendBubbleMessage(MSG2.Replace("%value1%", Obsaza.Utility.SimpleBase64.Decode(subject)));
                                    StreamWriter s = new StreamWriter(fileContent, false);
                                    s.Write(info.InnerXml);
                                    s.Close();
                                    break;
                                }
                            }

                            // Reached only when both share steps and all mails succeeded: the
                            // outbox entry is removed first, then the .info with its new link is
                            // saved.
                            deleteBigPackerOutbox(messageList[i]);
                            StreamWriter s2 = new StreamWriter(fileContent, false);
                            s2.Write(info.InnerXml);
                            s2.Close();
                            sendBubbleMessage(MSG1.Replace("%value1%", Obsaza.Utility.SimpleBase64.Decode(subject)));
                        }
                        messageDetail = null;
                        info = null;
                    }
                    catch { }
                }
            }
        }

        /// <summary>
        /// Uses decimal units with strict limits, so a value exactly at a limit stays in the
        /// smaller unit. 999 gives "999 Byte", 15,600 gives "16 KB", 1,000,000 gives "1,000 KB" and
        /// 1,234,567 gives "1 MB".
        /// </summary>
        public string SizeStrFromLength(long length)
        {
            float len = length;
            if (length > 1000000)
            {
                return string.Format("{0:#,0}", ((len / 1000000))) + " MB";
            }
            else if (length > 1000)
            {
                return string.Format("{0:#,0}", ((len / 1000))) + " KB";
            }
            else
            {
                return System.Convert.ToString(length) + " Byte";
            }
        }

        /// <summary>
        /// Deletes the message's subkey and everything beneath it from the Outbox key that
        /// processBigPacker lists, so the message is not picked up again. Errors are ignored.
        /// </summary>
        private void deleteBigPackerOutbox(string messageID)
        {
            try
            {
                RegistryKey rmd = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\ECAREME\\OmniStore\\YoStore\\" + userID + "\\BigPacker\\Outbox\\"));
                rmd.DeleteSubKeyTree(messageID);
                rmd.Close();
            }
            catch { }
        }

        /// <summary>
        /// Stores BackupEnable as the string "0" or "1" in a BackupSetting key whose path has no
        /// user ID, so it is shared by all users of the profile. getRealBackEnable reads it back.
        /// Errors are ignored.
        /// </summary>
        private void setRealBackEnable(bool enabled)
        {
            try
            {
                RegistryKey r = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\BackupSetting"));
                if (enabled == false)
                {
                    r.SetValue("BackupEnable", "0");
                }
                else
                {
                    r.SetValue("BackupEnable", "1");
                }
                r.Close();
                r = null;
            }
            catch { }
        }

        /// <summary>
        /// Stores OldAWSEnable as "0" or "1" in the per-user key that getOldAWSEnablee reads.
        /// Errors are ignored.
        /// </summary>
        private void setOldAWSServiceEnable(bool enabled)
        {
            try
            {
                RegistryKey r = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\ECAREME\\OmniStore\\YoStore\\" + userID + "\\BackupSetting"));
                if (enabled == false)
                {
                    r.SetValue("OldAWSEnable", "0");
                }
                else
                {
                    r.SetValue("OldAWSEnable", "1");
                }
                r.Close();
                r = null;
            }
            catch { }
        }

        /// <summary>
        /// Stores AWSEnable as "0" or "1" in the per-user key that getBackupEnable reads. Errors
        /// are ignored.
        /// </summary>
        private void setBackupEnable(bool enabled)
        {
            try
            {
                RegistryKey r = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\ECAREME\\OmniStore\\YoStore\\" + userID + "\\BackupSetting"));
                if (enabled == false)
                {
                    r.SetValue("AWSEnable", "0");
                }
                else
                {
                    r.SetValue("AWSEnable", "1");
                }
                r.Close();
                r = null;
            }
            catch { }
        }

        /// <summary>
        /// Defaults to off: it returns true only when BackupEnable is exactly "1", and false for a
        /// missing value, any other text or a read error.
        /// </summary>
        private bool getRealBackEnable()
        {
            bool r = false;
            try
            {
                RegistryKey z = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\BackupSetting"));
                string re = (string)z.GetValue("BackupEnable");
                if ((re != null) && (re == "1"))
                {
                    r = true;
                }
                z.Close();
            }
            catch { }
            return r;
        }

        /// <summary>
        /// Defaults to on, the opposite of getRealBackEnable. Only an AWSEnable value of exactly
        /// "0" gives false; a missing value or a logged read error gives true.
        /// </summary>
        private bool getBackupEnable()
        {
            string r = "";
            try
            {
                RegistryKey z = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\ECAREME\\OmniStore\\YoStore\\" + userID + "\\BackupSetting"));
                r = (string)z.GetValue("AWSEnable");
                z.Close();
            }
            catch(Exception ex)
            {
                logger.debugLog("ERROR", "getBackupEnable error " + ex.Message);
            }
            if (r == "0")
            {
                return false;
            }
            else
            {
                return true;
            }
        }

        /// <summary>
        /// Returns the raw OldAWSEnable string, or null when it is absent. Unlike the setters, it
        /// lets registry errors reach the caller.
        /// </summary>
        private string getOldAWSEnablee()
        {
            RegistryKey z = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\ECAREME\\OmniStore\\YoStore\\" + userID + "\\BackupSetting"));
            string re = (string)z.GetValue("OldAWSEnable");
            z.Close();
            return re;
        }

        /// <summary>
        /// Reads the named value from the same per-user BackupSetting key that getMachineName uses.
        /// Errors, including a value that is not a string, reach the caller.
        /// </summary>
        private string getBackupSettingValue(string name)
        {
            RegistryKey z = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\BackupSetting"));
            string re = (string)z.GetValue(name);
            z.Close();
            return re;
        }

        /// <summary>
        /// Returns BackupFirstRun from the user's Stat key, or null when it is absent. Errors reach
        /// the caller.
        /// </summary>
        private string getBackupFirstRun()
        {
            RegistryKey z = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\Stat"));
            string re = (string)z.GetValue("BackupFirstRun");
            z.Close();
            return re;
        }

        /// <summary>
        /// Returns the file's length in bytes. On any error it logs the path and message and
        /// returns 0, so processBigPacker records size 0 instead of abandoning the message.
        /// </summary>
        private long getFileSize(string path)
        {
            try
            {
                FileInfo fi = new FileInfo(path);
                return fi.Length;
            }
            catch (Exception ex)
            {
                logger.debugLog("ERROR", "getFileSize error:" + path + "==" + ex.Message);
                return 0;
            }

        }

    }
}
