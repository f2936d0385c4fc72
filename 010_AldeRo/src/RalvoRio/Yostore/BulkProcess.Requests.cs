/*
 * Builds a new webUpload from this engine's session fields for each server call, and forwards
 * posting, status reporting and machine-name lookups to it. getCurrentFolderID sends a propfind
 * for a named folder and, when asked, a create request. getCurrentFolderID_Result then turns
 * either reply into an id, a sentinel or an empty string. Both requests read tokenString and
 * etagString, and each reply that parses updates etagString for the next request.
 */
using System.Xml;
using Obsaza.Utility;

namespace RalvoRio.Yostore
{
    partial class BulkProcess
    {
        /// <summary>
        /// A webUpload set up with this engine's session, as uploadFile_O sets one up; it holds
        /// the server-call helpers that the engine shares with the upload.
        /// </summary>
        private webUpload NewWebUpload(bool isBackup)
        {
            webUpload wu = new webUpload(ref PF, ref logger);
            wu.strWorkID = strWorkID;
            wu.ShowAllLog = ShowAllLog;
            wu.PrivateOpenIDLogin = PrivateOpenIDLogin;
            wu.PrivateSAMLLogin = PrivateSAMLLogin;
            wu.strProductFullName = strProductFullName;
            wu.strPanelAPFileName = strPanelAPFileName;
            wu.strProductName = strProductName;
            wu.userID = userID;
            wu.tokenString = tokenString;
            // GetSID ignores its flag, so sync and backup uploads both get sequenceID.
            wu.sid = GetSID(isBackup);
            wu.stringProgKey = stringProgKey;
            wu.isBackup = isBackup;
            wu.versionString = versionString;
            wu.stringManufacturer = stringManufacturer;
            wu.stringProductName = stringProductName;
            wu.SURL1 = SURL1;
            // OBPD.LastCommand is copied when the upload is built, so a later change is not seen
            // by an upload already made.
            wu.inlastCommand = OBPD.LastCommand;
            return wu;
        }

        /// <summary>Returns the reply, or "&lt;status&gt;999&lt;/status&gt;" on a network failure.</summary>
        private string postData(string rUrl, string dataStr, bool isBackup)
        {
            return postData(rUrl, dataStr, isBackup, false);
        }

        private string postData(string rUrl, string dataStr, bool isBackup, bool isGroupAware)
        {
            // A fresh webUpload per call means no upload state carries over from one post to the
            // next, only the engine's fields.
            return NewWebUpload(isBackup).postData(rUrl, dataStr, isGroupAware);
        }

        private void CallApiStatus2OP()
        {
            NewWebUpload(false).CallApiStatus2OP();
        }

        private void CallApiStatusNeedResetPwd(string inType)
        {
            NewWebUpload(false).CallApiStatusNeedResetPwd(inType);
        }

        private bool IsNumeric(object Expression)
        {
            // IsNumeric is static on webUpload, so no session object is built for it.
            return webUpload.IsNumeric(Expression);
        }

        private string GetMachineName()
        {
            return NewWebUpload(false).GetMachineName();
        }

        /// <summary>The service id sent with sync and backup calls alike.</summary>
        private string GetSID(bool isBackup)
        {
            return sequenceID;
        }

        /// <summary>
        /// The id of the folder named folderName under parentFolderID, created there when it is
        /// missing and create is set. Returns "system.notfund" when it is missing and not created,
        /// "NETWORK_ERROR" on a network failure and "" on any other failure.
        /// </summary>
        internal string getCurrentFolderID(string folderName, string parentFolderID, bool create, string inUserId)
        {
            // The folder counts as shared only when inUserId is non-empty and differs from userID.
            // An empty or equal id looks under userID's own tree.
            bool shared = !string.IsNullOrEmpty(inUserId) && inUserId != userID;
            string owner = shared ? inUserId : userID;
            // Both requests are posted with isBackup true. For a shared owner, postData also gets
            // isGroupAware true, and the body carries isshared.
            string result = postData(SURL1.infoRelayURL + "/find/propfind/", "<propfind><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><userid>" + owner + "</userid><parent>" + parentFolderID + "</parent><find>" + SimpleBase64.Encode(folderName) + "</find><type>system.folder</type>" + (shared ? "<isshared>1</isshared>" : "") + "</propfind>", true, shared);
            string id = getCurrentFolderID_Result(result, "propfind");
            // For example, a missing folder with create false returns "system.notfund". Any other
            // propfind result, including "" or "NETWORK_ERROR", is returned without trying to
            // create.
            if (id != "system.notfund" || !create)
            {
                return id;
            }
            // Convert.ToUInt64 rounds the elapsed seconds, so 1.6 s becomes 2. All three folder
            // times use this one value.
            string seconds = System.Convert.ToUInt64((System.DateTime.UtcNow - unix_start_time).TotalSeconds).ToString();
            result = postData(SURL1.infoRelayURL + "/folder/create/", "<create><token>" + tokenString + "</token><scrip>" + etagString + "</scrip><userid>" + owner + "</userid><parent>" + parentFolderID + "</parent><display>" + SimpleBase64.Encode(folderName) + "</display><isencrypted>0</isencrypted><attribute><creationtime>" + seconds + "</creationtime><lastaccesstime>" + seconds + "</lastaccesstime><lastwritetime>" + seconds + "</lastwritetime></attribute><issharing>0</issharing>" + (shared ? "<isgroupaware>1</isgroupaware>" : "") + "</create>", true, shared);
            return getCurrentFolderID_Result(result, "create");
        }

        /// <summary>
        /// The id in a propfind or create reply; "system.notfund" for a propfind that found no
        /// folder.
        /// </summary>
        private string getCurrentFolderID_Result(string result, string root)
        {
            // Status 2 is tested first. The closing tag keeps "<status>2</status>" from matching
            // 20 or 22.
            if (result.IndexOf("<status>2</status>") != -1)
            {
                CallApiStatus2OP();
                logger.debugLog("ERROR", "getCurrentFolderID: Invalid username / password.");
                // The token is cleared, so later requests built from tokenString carry no token.
                setToken("");
                return "";
            }
            if (result.IndexOf("<status>20</status>") != -1 || result.IndexOf("<status>22</status>") != -1)
            {
                string status = result.IndexOf("<status>20</status>") != -1 ? "20" : "22";
                logger.debugLog("ERROR", "getCurrentFolderID: status " + status);
                CallApiStatusNeedResetPwd(status);
                return "";
            }
            if (result.IndexOf("<status>999</status>") != -1)
            {
                logger.debugLog("ERROR", "getCurrentFolderID: Network error.");
                return "NETWORK_ERROR";
            }
            // Any reply without status 0 that was not handled above gives "".
            if (result.IndexOf("<status>0</status>") == -1)
            {
                logger.debugLog("ERROR", "getCurrentFolderID: Unexcepted result.");
                return "";
            }
            try
            {
                XmlDocument xml = new XmlDocument();
                // With no resolver, the parser fetches no external resources named in the reply.
                xml.XmlResolver = null;
                xml.LoadXml(result);
                XmlNode node = xml.SelectSingleNode(root);
                XmlNode scrip = node.SelectSingleNode("scrip");
                if (scrip != null)
                {
                    // The returned scrip becomes the scrip sent with the next request.
                    etagString = scrip.InnerText;
                }
                XmlNode type = node.SelectSingleNode("type");
                // A match of another type counts as not found, so getCurrentFolderID may go on to
                // create the folder. A reply with no type node is read as a folder.
                if (type != null && type.InnerText != "system.folder")
                {
                    return "system.notfund";
                }
                // A reply missing the root or id node throws here, and the catch returns "".
                return node.SelectSingleNode("id").InnerText;
            }
            catch
            {
                logger.debugLog("ERROR", "getCurrentFolderID: Invalid XML.");
                return "";
            }
        }
    }
}
