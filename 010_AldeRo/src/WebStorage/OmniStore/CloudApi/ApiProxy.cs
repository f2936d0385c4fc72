/*
 * Static client for an XML-over-HTTPS storage service. It obtains a sign-in token and the service
 * gateway, then browses, looks up, creates, renames, moves and removes folders and files, and
 * uploads files in three steps. The folder and file calls post an XML string through postData,
 * which adds headers from the caller's ClientProfile and returns the reply text or null; callers
 * then check a status element or read fixed paths. The profile holds the shared state: token
 * requests need serviceportal or servicegateway, and the relay calls need token, inforelay and
 * webrelay already set. Uploads run InitUpload, then ResumeUpload, then FinishUpload, linked by
 * the transaction id.
 */
using System;
using System.Xml;
using System.Net;
using System.IO;
using System.Text;
using System.Security.Cryptography;
using log4net;

using Obsaza.Utility;

using WebStorage.OmniStore.CloudApi.Request;
using WebStorage.OmniStore.CloudException;


namespace WebStorage.OmniStore.CloudApi
{
    public class ApiProxy
    {
        private const string CLSNAME = "ApiProxy";

        private static ILog log = log4net.LogManager.GetLogger(CLSNAME);

        private const int BUFFER_SIZE = 1048576;
        /// <summary>
        /// Unix epoch; getUploadAttribute subtracts it from a file's UTC last-write time to get
        /// whole seconds.
        /// </summary>
        private static readonly DateTime unix_start_time = new DateTime(1970, 1, 1);

        /// <summary>
        /// Base64 of a fixed UTF-8 label, computed once and sent as x-machinename in each upload
        /// attribute block.
        /// </summary>
        private static readonly string xmachinename = Convert.ToBase64String(Encoding.UTF8.GetBytes("StartOn App"));

        public enum system
        {
            folder,
            file,
            unknown
        };

        /// <summary>
        /// Indexed by the system enum's ordinal, so folder (0) pairs with "system.folder"; keep
        /// both lists in the same order.
        /// </summary>
        private static readonly String[] sysStringValues = { "system.folder", "system.file", "system.unknown" };

        #region functions

        /// <summary>
        /// The WebClient used by the upload calls is rebuilt from the caller's profile on each
        /// call, so its headers (cookie, sid, version) follow that profile.
        /// </summary>
        private static WebClient wc = null;
        //For initial the upload file
        public static XmlDocument acquireToken(ClientProfile clientProfile)
        {
            // Returns the parsed acquiretoken reply, or null when no gateway can be found or the
            // post or parse fails. A null reply from postData makes LoadXml throw, which lands in
            // the catch. Callers read the token and relay names from the returned document.
            string aaaResponse;
            XmlDocument outputXMLDoc = new XmlDocument();

            try
            {
                // requestServiceGateway does not set servicegateway on success, so it is taken
                // from the reply here; the second check returns null if the lookup failed.
                if (string.IsNullOrEmpty(clientProfile.servicegateway))
                {
                    XmlDocument gatewayDoc = requestServiceGateway(clientProfile);
                    if (gatewayDoc != null)
                    {
                        clientProfile.servicegateway = "https://" + gatewayDoc.DocumentElement.SelectSingleNode("servicegateway").InnerText;
                    }

                    if (string.IsNullOrEmpty(clientProfile.servicegateway))
                    {
                        return null;
                    }
                }

                // Signs in with the symmetric password and program key. AcquireTokenRequest sends
                // only the first 24 characters of progkey and throws if it is shorter, and this
                // catch turns that into null as well.
                AcquireTokenRequest request = new AcquireTokenRequest(clientProfile.asusid, clientProfile.symmPassword, clientProfile.progkey);

                aaaResponse = postData(clientProfile.servicegateway + "/member/acquiretoken/", request.ToString(), clientProfile);

                outputXMLDoc.LoadXml(aaaResponse);
            }
            catch
            {
                // On any failure the profile's token is cleared, so later calls send an empty
                // token until a new one is fetched.
                clientProfile.token = "";
                return null;
            }

            return outputXMLDoc;
        }

        // this method needed to get initial 
        public static XmlDocument requestToken(ClientProfile clientProfile)
        {
            // Same shape as acquireToken, but it signs in with the hashed password and the
            // previous token (lastToken). It returns the parsed reply, or null with the token
            // cleared.
            string aaaResponse;
            XmlDocument outputXMLDoc = new XmlDocument();

            try
            {
                log.Debug("servicegateway = " + clientProfile.servicegateway);

                if (string.IsNullOrEmpty(clientProfile.servicegateway))
                {
                    log.Debug("do requestServiceGateway");
                    // Unlike acquireToken, the gateway document is used without a null check: when
                    // requestServiceGateway returns null, the NullReferenceException is caught
                    // below and the method returns null.
                    var xmlRoot = requestServiceGateway(clientProfile).DocumentElement;
                    clientProfile.servicegateway = "https://" + xmlRoot.SelectSingleNode("servicegateway").InnerText;

                    if (string.IsNullOrEmpty(clientProfile.servicegateway))
                    {
                        return null;
                    }
                }

                RequestTokenRequest request = new RequestTokenRequest(clientProfile.asusid, clientProfile.hashedPwd, clientProfile.lastToken);

                log.Debug(clientProfile.servicegateway + "/member/requesttoken/");

                aaaResponse = postData(clientProfile.servicegateway + "/member/requesttoken/", request.ToString(), clientProfile);

                outputXMLDoc.LoadXml(aaaResponse);
            }
            catch (Exception ex)
            {
                log.Debug(ex.StackTrace);
                clientProfile.token = "";
                return null;
            }

            return outputXMLDoc;
        }

        // this method for setup servicegateway
        public static XmlDocument requestServiceGateway(ClientProfile clientProfile)
        {
            // Posts to serviceportal, not servicegateway. It returns the parsed reply, or null
            // with servicegateway cleared when the reply is empty, null (LoadXml then throws) or
            // not valid XML.
            string rsgResponse = "";
            try
            {
                XmlDocument outputXMLDoc = new XmlDocument();

                RequestServiceGatewayRequest request = new RequestServiceGatewayRequest(clientProfile.asusid, clientProfile.hashedPwd);

                log.Debug(clientProfile.serviceportal + "/member/requestservicegateway/");

                rsgResponse = postData(clientProfile.serviceportal + "/member/requestservicegateway/", request.ToString(), clientProfile);
                if (rsgResponse == "")
                {
                    clientProfile.servicegateway = "";
                    return null;
                }
                outputXMLDoc.LoadXml(rsgResponse);

                return outputXMLDoc;
            }
            catch (Exception ex)
            {
                log.Error(ex.StackTrace);
                clientProfile.servicegateway = "";
                return null;
            }
        }

        /// <summary>
        /// Lists one folder's entries through a request built by hand, with the current tick count
        /// as scrip. The parsed reply is returned only when it contains status 0; otherwise the
        /// reply is logged and null returned, which BasicApi.BrowseFolder reads as a failed browse.
        /// </summary>
        public static XmlDocument FolderBrowse(string FolderID, ClientProfile clientProfile)
        {
            string offlineRequest = "<browse><token>" + clientProfile.token + "</token><scrip>" + Environment.TickCount + "</scrip>" + "<userid>" + clientProfile.asusid + "</userid><folderid>" + FolderID + "</folderid>" + "<language></language></browse>";

            string offlineResponse = postData(clientProfile.inforelay + "/inforelay/browsefolder/", offlineRequest, clientProfile);

            // Any reply without a literal <status>0</status> counts as a failure, as does a null
            // reply from postData.
            if (offlineResponse == null || offlineResponse.IndexOf("<status>0</status>") < 0)
            {
                log.Warn(offlineResponse);
                return null;
            }

            XmlDocument outputXMLDoc = new XmlDocument();
            outputXMLDoc.LoadXml(offlineResponse);

            return outputXMLDoc;
        }

        /// <summary>
        /// Same endpoint and success test as FolderBrowse, but the body comes from
        /// BrowseFolderRequest, which also takes the FOLDER argument.
        /// </summary>
        public static XmlDocument BrowseFolder(string fid, string FOLDER, ClientProfile clientProfile)
        {
            BrowseFolderRequest request = new BrowseFolderRequest(clientProfile.asusid, clientProfile.token, fid, FOLDER);

            string responseStr = postData(clientProfile.inforelay + "/inforelay/browsefolder/", request.ToString(), clientProfile);

            if (responseStr == null || responseStr.IndexOf("<status>0</status>") < 0)
            {
                log.Warn(responseStr);
                return null;
            }
            else
            {
                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.LoadXml(responseStr);
                return xmlDoc;
            }
        }

        /// <summary>
        /// Looks up a child named FName under parentFolderID and returns {type, id}. A name whose
        /// Base64 form is empty throws IllegalArgumentException before any request. Every later
        /// failure, including status 2, a null reply or a missing node, returns {"", ""}.
        /// </summary>
        public static string[] Propfind(string FName, string parentFolderID, PropFindRequest.Type type, ClientProfile up)
        {
            if (string.IsNullOrEmpty(SimpleBase64.Encode(FName)))
            {
                throw new IllegalArgumentException("PropFind " + FName + " Can not convert into Base64 string!!");
            }

            XmlDocument responseXMLDoc = new XmlDocument();
            PropFindRequest request = new PropFindRequest(up.asusid, up.token, parentFolderID, FName, type);

            try
            {
                string responseStr = postData(up.inforelay + "/find/propfind/", request.ToString(), up);

                if (responseStr.IndexOf("<status>2</status>") != -1)
                {
                    responseXMLDoc = null;
                    return new string[2] { "", "" };
                }

                responseXMLDoc.LoadXml(responseStr);

                // The root must be a propfind element, and its first type and id children give the
                // pair. Example: <propfind><type>T</type><id>42</id></propfind> gives {"T", "42"}.
                XmlNodeList ProidNodes = responseXMLDoc.SelectNodes("propfind");

                string typeStr = ProidNodes.Item(0).SelectNodes("type").Item(0).InnerText;
                string objectid = ProidNodes.Item(0).SelectNodes("id").Item(0).InnerText;
                return new string[2] { typeStr, objectid };
            }
            catch
            {
                return new string[2] { "", "" };
            }
        }

        /// <summary>
        /// get folderID for the FolderName
        /// </summary>
        /// <param name="userProfile"></param>
        /// <param name="FolderName"></param>
        /// <param name="parentFolderID"></param>
        /// <returns></returns>
        public static string getFolderID(ClientProfile userProfile, string FolderName, string parentFolderID)
        {
            // Returns the id half of Propfind's pair. It is "" when the folder is not found or the
            // lookup fails, and null only when Propfind throws for a name that cannot be
            // Base64-encoded.
            string[] idType = new string[] { "", "" };
            try
            {
                idType = Propfind(FolderName, parentFolderID, PropFindRequest.Type.folder, userProfile);

                log.Debug(">>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>");
                log.Debug("getFolderID" + idType[0] + "/" + idType[1]);
            }
            catch (Exception ex)
            {
                log.Error(ex.StackTrace);
                return null;
            }

            return idType[1];
        }

        /// <summary>
        /// get size for the FolderID's folder
        /// </summary>
        /// <param name="userProfile"></param>
        /// <param name="FolderID"></param>
        /// <returns></returns>
        public static string getFolderSize(ClientProfile userProfile, string FolderID)
        {
            // sumfoldersize already maps status 2 and errors to "". So this returns "" in those
            // cases, and null only if building the request throws, for example on a null profile.
            string fsize = "";

            try
            {
                fsize = sumfoldersize(FolderID, userProfile);
            }
            catch
            {
                return null;
            }

            return fsize;
        }

        /// <summary>
        /// Removes one file by id. A null reply from postData, or a reply without remove/status,
        /// makes the parsing below throw to the caller.
        /// </summary>
        public static void removeAFile(ClientProfile userProfile, string fileId)
        {
            string request = "<remove><token>" + userProfile.token + "</token>" + "<userid>" + userProfile.asusid + "</userid>" + "<id>" + fileId + "</id>" + "</remove>";
            string response = null;
            try
            {
                response = postData(userProfile.inforelay + "/file/remove/", request, userProfile);
            }
            catch (Exception ex)
            {
                log.Error(ex.Message);
            }
            XmlDocument outputXMLDoc = new XmlDocument();
            outputXMLDoc.LoadXml(response);

            string state = outputXMLDoc.SelectNodes("remove").Item(0).SelectNodes("status").Item(0).InnerText;
        }

        /// <summary>
        /// Removes a folder by id with ischildonly set to 0. The reply is parsed as in removeAFile,
        /// so a null or malformed reply throws to the caller.
        /// </summary>
        public static void removeAFolder(ClientProfile clientProfile, string folderID)
        {
            string request = "<remove><token>" + clientProfile.token + "</token>" + "<userid>" + clientProfile.asusid + "</userid>" + "<id>" + folderID + "</id>" + "<ischildonly>0</ischildonly>" + "</remove>";

            string response;
            try
            {
                response = postData(clientProfile.inforelay + "/folder/remove/", request, clientProfile);
            }
            catch (Exception ex)
            {
                log.Error(ex.Message);
                return;
            }

            XmlDocument outputXMLDoc = new XmlDocument();
            outputXMLDoc.LoadXml(response);
            string state = outputXMLDoc.SelectNodes("remove").Item(0).SelectNodes("status").Item(0).InnerText;
        }

        /// <summary>
        /// Creates a folder whose display name is the Base64 of its UTF-8 bytes, with creation,
        /// access and write times all set to now. It returns the new id from create/id, or null
        /// when that node is missing; a null reply makes LoadXml throw to the caller.
        /// </summary>
        public static string createFolder(ClientProfile clientProfile, string folderName, string parentFolderID)
        {
            string request;

            string folderNameB64 = null;
            byte[] encFolderName = Encoding.UTF8.GetBytes(folderName);
            try
            {
                folderNameB64 = Convert.ToBase64String(encFolderName);
            }
            catch (Exception ex)
            {
                log.Error(ex.StackTrace);
                return null;
            }

            request = "<create><token>" + clientProfile.token + "</token>" + "<userid>" + clientProfile.asusid + "</userid>" + "<parent>" + parentFolderID + "</parent>" + "<isencrypted>0</isencrypted>" + "<display>" + folderNameB64 + "</display>" + " <attribute>" + createAttributeTag(DateTime.Now, DateTime.Now, DateTime.Now) + "</attribute></create>";

            string response;
            try
            {
                response = postData(clientProfile.inforelay + "/folder/create/", request, clientProfile);
            }
            catch (Exception e)
            {
                return "-1" + e.Message.ToString();
            }

            XmlDocument outputXMLDoc = new XmlDocument();
            outputXMLDoc.LoadXml(response);

            XmlNodeList ProidNodes = outputXMLDoc.SelectNodes("create");

            string folderID = null;
            try
            {
                folderID = ProidNodes.Item(0).SelectNodes("id").Item(0).InnerText;
            }
            catch (Exception ex)
            {
                log.Warn(ex.Message);
            }

            return folderID;
        }

        /// <summary>
        /// Renames a folder, sending the new name as Base64 of its UTF-8 bytes. The reply is not
        /// inspected, so a failed rename shows only in postData's debug log.
        /// </summary>
        public static void renameFolder(ClientProfile clientProfile, string folderID, string newFolderName)
        {
            string request;

            string folderNameB64 = null;
            byte[] encFolderName = Encoding.UTF8.GetBytes(newFolderName);
            try
            {
                folderNameB64 = Convert.ToBase64String(encFolderName);
            }
            catch (Exception ex)
            {
                log.Error(ex.StackTrace);
                return;
            }

            request = "<rename><token>" + clientProfile.token + "</token>" + "<userid>" + clientProfile.asusid + "</userid>" + "<id>" + folderID + "</id>" + "<isencrypted>0</isencrypted>" + "<display>" + folderNameB64 + "</display>" + "</rename>";

            try
            {
                postData(clientProfile.inforelay + "/folder/rename/", request, clientProfile);
            }
            catch (Exception ex)
            {
                log.Error(ex.Message.ToString());
            }
        }

        /// <summary>
        /// Moves a folder under destinationParentFolderID. As in renameFolder, the reply is
        /// ignored.
        /// </summary>
        public static void moveFolder(ClientProfile clientProfile, string folderID, string destinationParentFolderID)
        {
            string request = "<move>" + "<token>" + clientProfile.token + "</token>" + "<userid>" + clientProfile.asusid + "</userid>" + "<id>" + folderID + "</id>" + "<parent>" + destinationParentFolderID + "</parent>" +
                              "</move>";

            try
            {
                postData(clientProfile.inforelay + "/folder/move/", request, clientProfile);
            }
            catch (Exception ex)
            {
                log.Error(ex.Message);
            }
        }

        /// <summary>
        /// Unlike renameFolder, the display name is encoded with SimpleBase64. The reply is
        /// likewise ignored.
        /// </summary>
        public static void renameFile(ClientProfile clientProfile, string fileID, string newFileName)
        {
            string request = "<rename><token>" + clientProfile.token + "</token>" + "<userid>" + clientProfile.asusid + "</userid>" + "<id>" + fileID + "</id>" + "<isencrypted>0</isencrypted>" + "<display>" + SimpleBase64.Encode(newFileName) + "</display>" + "</rename>";

            try
            {
                postData(clientProfile.inforelay + "/file/rename/", request, clientProfile);
            }
            catch (Exception ex)
            {
                log.Error(ex.Message);
            }
        }

        /// <summary>
        /// File version of moveFolder: it posts to /file/move/ with the same body shape and does
        /// not check the reply.
        /// </summary>
        public static void moveFile(ClientProfile clientProfile, string fileID, string destinationParentFolderID)
        {
            string request = "<move>" + "<token>" + clientProfile.token + "</token>" + "<userid>" + clientProfile.asusid + "</userid>" + "<id>" + fileID + "</id>" + "<parent>" + destinationParentFolderID + "</parent>" + "</move>";

            try
            {
                postData(clientProfile.inforelay + "/file/move/", request, clientProfile);
            }
            catch (Exception ex)
            {
                log.Error(ex.Message);
            }
        }

        /// <summary>
        /// Device name sent as x-asc-device-name: the machine name cut to its first 20 characters,
        /// then SimpleBase64-encoded. A 25-character name loses its last 5 characters.
        /// </summary>
        private static string GetMachineName()
        {
            string machineName = System.Environment.MachineName;
            if (machineName.Length > 20)
                machineName = machineName.Substring(0, 20);
            return SimpleBase64.Encode(machineName);
        }

        /// <summary>
        /// Builds a new WebClient that carries the profile's cookie, sid and version, the OS
        /// major.minor (for example "10.0") and the device name. Unlike postData, it sets no
        /// Authorization header.
        /// </summary>
        public static WebClient GetWebClient(ClientProfile clientProfile)
        {
            WebClient client = new WebClient();
            client.Headers.Add("Cookie", clientProfile.cookie);
            client.Headers.Add("x-asc-sid", clientProfile.sid);
            client.Headers.Add("x-asc-os-version", Convert.ToString(System.Environment.OSVersion.Version.Major) + "." + Convert.ToString(System.Environment.OSVersion.Version.Minor));
            client.Headers.Add("x-asc-sid-version", clientProfile.version);
            client.Headers.Add("x-asc-device-name", GetMachineName());
            return client;
        }

        /// <summary>
        /// Builds the init upload URL. The whole file is read once to compute a SHA-512 digest,
        /// written into sg as lowercase hex without dashes (128 characters). The name and the
        /// attribute XML are URL-escaped, fs carries the byte length and pa the parent folder id.
        /// </summary>
        private static string getInitUploadUrl(ClientProfile userProfile, string parent, FileInfo fi)
        {
            FileStream fs = fi.OpenRead();
            string md5 = null;
            using (SHA512 hashObj = new SHA512Managed())
            {
                md5 = BitConverter.ToString(hashObj.ComputeHash(fs)).Replace("-", "").ToLower();
            }
            fs.Close();
            return userProfile.webrelay + "/webrelay/initbinaryupload/?tk=" + userProfile.token + "&na=" + Uri.EscapeDataString(SimpleBase64.Encode(fi.Name)) + "&at=" + Uri.EscapeDataString(getUploadAttribute(fi)) + "&fs=" + fi.Length + "&pa=" + parent + "&sg=" + md5;
        }

        /// <summary>
        /// The resume URL carries the sid as dis, plus the token and the transaction id from
        /// InitUpload.
        /// </summary>
        private static string getResumeUploadUrl(ClientProfile userProfile, string transactionID)
        {
            return userProfile.webrelay + "/webrelay/resumebinaryupload/?dis=" + userProfile.sid + "&tk=" + userProfile.token + "&tx=" + transactionID;
        }

        private static string getFinishUploadUrl(ClientProfile userProfile, string transactionID, string chksum)
        {
            // A null checksum is sent as an empty lsg value.
            return userProfile.webrelay + "/webrelay/finishbinaryupload/?tk=" + userProfile.token + "&tx=" + transactionID + "&lsg=" + (chksum == null ? "" : chksum);
        }

        /// <returns>true for get result from server,false retry to login</returns>
        public static bool InitUpload(ClientProfile userProfile, string parent, FileInfo fi, out string transactionID, out string lastCheckSum, out string fileid)
        {
            // The result stays false unless the reply's root has status 0; in that case fileid,
            // transid and latestchecksum are copied when present. All three outputs start as null,
            // so the failure paths leave them null.
            bool result = false;
            string response = null;
            XmlDocument outputXMLDoc = new XmlDocument();
            transactionID = null;
            lastCheckSum = null;
            fileid = null;
            try
            {
                string request = getInitUploadUrl(userProfile, parent, fi);

                // Replaces the shared static client with one built from this profile before the
                // request.
                wc = GetWebClient(userProfile);

                log.Info(request);

                // The init call is a GET. WebClient throws on network or HTTP errors, and the
                // catch turns that into false.
                response = wc.DownloadString(request);

                outputXMLDoc.LoadXml(response);
                XmlNode statusNode = outputXMLDoc.DocumentElement.SelectSingleNode("status");
                if (statusNode != null)
                {
                    if (statusNode.InnerText == "0")
                    {
                        // uploadAFile treats a non-empty fileid here as a finished upload and
                        // skips the resume and finish steps.
                        statusNode = outputXMLDoc.DocumentElement.SelectSingleNode("fileid");
                        if (statusNode != null)
                        {
                            fileid = statusNode.InnerText;
                        }

                        statusNode = outputXMLDoc.DocumentElement.SelectSingleNode("transid");
                        if (statusNode != null)
                        {
                            transactionID = statusNode.InnerText;
                        }

                        statusNode = outputXMLDoc.DocumentElement.SelectSingleNode("latestchecksum");
                        if (statusNode != null)
                        {
                            lastCheckSum = statusNode.InnerText;
                        }

                        log.Info("transid=" + transactionID + "\tlatestchecksum=" + lastCheckSum);

                        result = true;
                    }
                    else
                    {
                        lastCheckSum = null;
                        log.Error("Init Upload Fail, Status !=0:" + response);
                    }
                }
                else
                {
                    lastCheckSum = null;
                    log.Error("Init Upload Fail, no status:" + response);
                }
            }
            catch (Exception ex)
            {
                lastCheckSum = null;
                log.Error(ex.StackTrace);
            }

            return result;
        }

        /// <summary>
        /// Sends the whole file in one POST to the resume URL for transactionID and returns true
        /// only for a status-0 reply. Exceptions from opening, sending or parsing are logged and
        /// give false.
        /// </summary>
        public static bool ResumeUpload(ClientProfile userProfile, FileInfo fi, string transactionID)
        {
            bool result = false;
            string response = null;
            XmlDocument outputXMLDoc = new XmlDocument();
            try
            {
                string request = getResumeUploadUrl(userProfile, transactionID);

                log.Info(request);

                FileStream fs;
                using (fs = fi.OpenRead())
                {
                    //只有status=0时,才是正常狀態

                    response = binaryUpload(userProfile, request, fs, fi.Length);

                    outputXMLDoc.LoadXml(response);

                    XmlNode statusNode = outputXMLDoc.DocumentElement.SelectSingleNode("status");
                    if (statusNode != null)
                    {
                        if (statusNode.InnerText == "0")
                        {
                            log.Info("Upload File OK:" + fi.Name + " for:" + userProfile.asusid);
                            result = true;
                        }
                        else
                        {
                            log.Error("Upload Fail, Status !=0:" + response);
                        }
                    }
                    else
                    {
                        log.Error("Upload Fail, no status:" + response);
                    }

                    fs.Close();

                    fs = null;
                }
            }
            catch (Exception ex)
            {
                log.Error(ex.StackTrace);
            }

            return result;
        }

        /// <summary>
        /// Streams fs to rUrl as a POST body of exactly fileSize bytes and returns the reply text.
        /// Exceptions are not caught here; ResumeUpload handles them.
        /// </summary>
        private static string binaryUpload(ClientProfile userProfile, string rUrl, FileStream fs, long fileSize)
        {
            string response = "";
            var wr = WebRequest.Create(rUrl);
            wr.Method = "POST";
            // The cookie is built from the sid here, not taken from the profile's cookie field as
            // in GetWebClient and postData.
            wr.Headers.Add("Cookie", "Cookie=OMNISTORE_VER=1_0;sid=" + userProfile.sid + ";");
            wr.Headers.Add("x-asc-sid", userProfile.sid);
            wr.Headers.Add("x-asc-os-version", Convert.ToString(System.Environment.OSVersion.Version.Major) + "." + Convert.ToString(System.Environment.OSVersion.Version.Minor));
            wr.Headers.Add("x-asc-sid-version", userProfile.version);
            wr.Headers.Add("x-asc-device-name", GetMachineName());


            UTF8Encoding utf8 = new UTF8Encoding();
            Stream sendStream;
            byte[] buffer = new byte[BUFFER_SIZE];
            int bytesRead = 0;

            // ContentLength must equal the number of bytes written below. fileSize comes from
            // FileInfo.Length, so if the file changes size during the upload, the write or
            // GetResponse throws.
            wr.ContentLength = fileSize;

            sendStream = wr.GetRequestStream();
            // Rewinds first so the upload starts at byte 0 whatever the stream position. Data goes
            // out in 1 MiB chunks: a 2.5 MiB file is written as 1 MiB, 1 MiB, then 0.5 MiB.
            fs.Seek(0, SeekOrigin.Begin);
            while ((bytesRead = fs.Read(buffer, 0, BUFFER_SIZE)) > 0)
            {
                sendStream.Write(buffer, 0, bytesRead);
            }
            sendStream.Close();

            WebResponse webResponse = wr.GetResponse();

            StreamReader streamReader = new StreamReader(webResponse.GetResponseStream(), utf8);

            // Reads the reply 256 characters at a time into a 257-slot buffer and appends each
            // piece until Read returns 0.
            char[] buff = new char[256 + 1];
            int count = streamReader.Read(buff, 0, 256);
            while (count > 0)
            {
                String temp = new String(buff, 0, count);
                response += temp;
                count = streamReader.Read(buff, 0, 256);
                temp = null;
            }
            webResponse.Close();

            utf8 = null;
            streamReader = null;
            buff = null;
            return response;
        }

        //返回true 表示傳輸成功
        public static bool FinishUpload(ClientProfile userProfile, string transactionID, string latestchecksum)
        {
            // Commits the transaction with a GET to the finish URL, passing the checksum
            // InitUpload returned. The result is true only for a status-0 reply and false for any
            // other reply or an exception.
            bool result = false;
            string response = null;
            XmlDocument outputXMLDoc = new XmlDocument();
            try
            {
                string request = getFinishUploadUrl(userProfile, transactionID, latestchecksum);

                log.Info(request);

                wc = GetWebClient(userProfile);

                response = wc.DownloadString(request);

                outputXMLDoc.LoadXml(response);
                XmlNode statusNode = outputXMLDoc.DocumentElement.SelectSingleNode("status");
                if (statusNode != null)
                {
                    if (statusNode.InnerText == "0")
                    {
                        log.Info("FinishUpload OK:\" + fi.Name + @\" for:" + userProfile.asusid);
                        result = true;
                    }
                    else
                    {
                        log.Error("Finish Upload Fail, Status !=0:" + response);
                    }
                }
                else
                {
                    log.Error("Finish Upload Fail, no status:" + response);
                }
            }
            catch (Exception ex)
            {
                log.Error(ex.StackTrace);
            }
            return result;
        }

        /// <summary>
        /// Builds the attribute XML sent as at in the init URL. All four time fields use the file's
        /// UTC last-write time in whole seconds since the Unix epoch, so creation and access times
        /// are not sent separately.
        /// </summary>
        private static string getUploadAttribute(FileInfo fi)
        {
            // Convert.ToUInt64 rounds to the nearest whole number, so 10.6 s after the epoch
            // becomes "11". A time before the epoch is negative and throws OverflowException,
            // which InitUpload's catch turns into false.
            string msecTag = Convert.ToString(Convert.ToUInt64((fi.LastWriteTimeUtc - unix_start_time).TotalSeconds));
            StringBuilder sbAttr = new StringBuilder();
            // finfo is the FileAttributes text in lower case, for example "archive" or "readonly,
            // archive".
            sbAttr.Append("<creationtime>").Append(msecTag).Append("</creationtime>").Append("<lastaccesstime>").Append(msecTag).Append("</lastaccesstime>").Append("<lastwritetime>").Append(msecTag).Append("</lastwritetime>").Append("<finfo>").Append(fi.Attributes.ToString().ToLower()).Append("</finfo>").Append("<x-timeforsynccheck>").Append(msecTag).Append("</x-timeforsynccheck>").Append("<x-machinename>").Append(xmachinename).Append("</x-machinename>");
            return sbAttr.ToString();
        }

        /// <summary>
        /// Asks for a folder's total size and returns the text of sumfoldersize/size. Status 2, a
        /// null reply (IndexOf then throws) and any parse error all give "".
        /// </summary>
        private static string sumfoldersize(string FolderID, ClientProfile clientProfile)
        {
            string offlineResponse;
            XmlDocument outputXMLDoc = new XmlDocument();

            string offlineRequest = "<sumfoldersize><token>" + clientProfile.token + "</token><scrip>" + Environment.TickCount + "</scrip><userid>" + clientProfile.asusid + "</userid><folderid>" + FolderID + "</folderid></sumfoldersize>";

            try
            {
                offlineResponse = postData(clientProfile.inforelay + "/fsentry/sumfoldersize/", offlineRequest, clientProfile);
                if (offlineResponse.IndexOf("<status>2</status>") != -1)
                {
                    outputXMLDoc = null;
                    return "";
                }
                outputXMLDoc.LoadXml(offlineResponse);
                return outputXMLDoc.SelectNodes("sumfoldersize").Item(0).SelectNodes("size").Item(0).InnerText;
            }
            catch
            {
                return "";
            }
        }

        /// <summary>
        /// get String after connect to rUrl
        /// </summary>
        /// <param name="rUrl"></param>
        /// <returns></returns>
        private static string postData(string rUrl, string dataStr, ClientProfile clientProfile)
        {
            // Returns the whole reply body as text, or null when creating, sending or reading the
            // request throws. HttpWebRequest throws WebException for error status codes, so those
            // also give null, and callers must test for null before using the result.
            string response = "";
            log.Debug("Url=" + rUrl);
            try
            {
                var wr = WebRequest.Create(rUrl);

                wr.Method = "POST";
                // Only postData sends the profile's authorization value; the WebClient and binary
                // upload paths do not.
                wr.Headers.Add("Authorization", clientProfile.authorization);
                wr.Headers.Add("Cookie", clientProfile.cookie);
                wr.Headers.Add("x-asc-sid", clientProfile.sid);
                wr.Headers.Add("x-asc-os-version", Convert.ToString(System.Environment.OSVersion.Version.Major) + "." + Convert.ToString(System.Environment.OSVersion.Version.Minor));
                wr.Headers.Add("x-asc-sid-version", clientProfile.version);
                wr.Headers.Add("x-asc-device-name", GetMachineName());

                UTF8Encoding utf8 = new UTF8Encoding();
                // A null or blank body is not sent: no request stream is opened and ContentLength
                // stays unset, but the request is still a POST.
                if (dataStr != null && dataStr.Trim().Length > 0)
                {
                    byte[] payload = utf8.GetBytes(dataStr);
                    wr.ContentLength = payload.Length;

                    Stream os = wr.GetRequestStream();
                    os.Write(payload, 0, payload.Length);
                    os.Close();
                }
                else
                {
                    log.Debug("dataStr=" + dataStr);
                }

                WebResponse webResponse = wr.GetResponse();

                // The reply is decoded as UTF-8, though a byte-order mark in the body can still
                // change the encoding the StreamReader uses.
                StreamReader streamReader = new StreamReader(webResponse.GetResponseStream(), utf8);

                char[] buff = new char[256 + 1];
                int count = streamReader.Read(buff, 0, 256);
                while (count > 0)
                {
                    String temp = new String(buff, 0, count);
                    response += temp;
                    count = streamReader.Read(buff, 0, 256);
                    temp = null;
                }
                webResponse.Close();

                utf8 = null;
                streamReader = null;
                buff = null;
                return response;
            }
            catch (Exception ex)
            {
                log.Debug(ex.StackTrace);
                return null;
            }
        }

        /// <summary>
        /// Builds the creation, access and write time elements from Times.GetTimestamp of each
        /// DateTime; createFolder passes DateTime.Now for all three. Unlike getUploadAttribute, it
        /// adds no finfo or machine name.
        /// </summary>
        private static string createAttributeTag(DateTime ct, DateTime la, DateTime lw)
        {
            string msecTagCT = Convert.ToString(Obsaza.Utility.Times.GetTimestamp(ct));
            string msecTagLA = Convert.ToString(Obsaza.Utility.Times.GetTimestamp(la));
            string msecTagLW = Convert.ToString(Obsaza.Utility.Times.GetTimestamp(lw));
            StringBuilder sbAttr = new StringBuilder();
            sbAttr.Append("<creationtime>").Append(msecTagCT).Append("</creationtime>").Append("<lastaccesstime>").Append(msecTagLA).Append("</lastaccesstime>").Append("<lastwritetime>").Append(msecTagLW).Append("</lastwritetime>");

            return sbAttr.ToString();
        }

        #endregion
    }
}
