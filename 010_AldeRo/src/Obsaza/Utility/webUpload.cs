/*
 * Uploads local files to a web relay server over HTTP and keeps the client's state in the current
 * user's registry. The main path is uploadAFile. It hashes the file with SHA-512 and looks up a
 * stored transaction ID so a broken upload can resume. It then calls initbinaryupload, sends the
 * bytes from the server's offset through UploadBinaryFile and closes with finishbinaryupload,
 * saving the transaction ID in the registry between steps. Other entry points send multipart posts
 * (uploadAFile_Directupload through UploadFileEx1, and UploadFileEx) or XML requests (postData,
 * used by getCurrentFileID). All of them read the caller-set public fields, report failures to
 * SURL1 and timings to inlastCommand, and build proxies from registry settings. A 403 reply or an
 * auth status reply leads to CallApiStatus2OP or CallApiStatusNeedResetPwd, which clear stored
 * credentials and ask the application to exit.
 */
using System;
using System.Linq;
using System.Text;
using System.Security.Cryptography;
using System.Net;
using System.IO;
using System.IO.Compression;
using System.Text.RegularExpressions;
using System.Xml;
using WeldeBex;
using Microsoft.VisualBasic;
using System.Collections.Specialized;
using Microsoft.Win32;
using System.Diagnostics;
using System.Web;

namespace Obsaza.Utility
{
    /// <summary>
    /// One instance carries the state for one upload. The caller fills the public fields (paths,
    /// IDs, token, SURL1, inlastCommand) and then calls an upload method. The methods read these
    /// fields instead of taking arguments, and uploadAFile and getCurrentFileID write fileID,
    /// hashValue and tokenString back, so two uploads running on one instance would overwrite each
    /// other's values.
    /// </summary>
    class webUpload
    {
        /// <summary>
        /// Used as the multipart filename by both multipart senders, and shown, cut to 30
        /// characters plus "...", in the tray tooltip during UploadBinaryFile.
        /// </summary>
        public string fileName = "";
        /// <summary>
        /// Sent as pa in every init and multipart request. getCurrentFileID refuses to run unless
        /// this field parses as a number that is not below -20.
        /// </summary>
        public string parentFolderID = "";
        public string attributeString = "";
        /// <summary>
        /// Both "" and "system.new" mean the server has no copy yet. Any other value is sent as fi
        /// so the server updates that file. uploadAFile may replace it with a freshly looked-up ID
        /// after status 214.
        /// </summary>
        public string fileID = "";
        /// <summary>
        /// filePath is the file actually opened, hashed and sent. originalFilePath is used for
        /// existence checks, progress records, the BigPacker match and the transaction key, so the
        /// two may name different files.
        /// </summary>
        public string filePath = "";
        public string originalFilePath = "";
        /// <summary>
        /// When inUserId is non-empty and differs from userID, requests act on another user's
        /// storage. They add igw=1 and an Authorization header, and propfind sends inUserId with
        /// isshared.
        /// </summary>
        public string userID = "";
        public string inUserId = "";
        /// <summary>
        /// Sent URL-encoded as na in initbinaryupload exactly as the caller supplies it; nothing
        /// here derives it from fileName.
        /// </summary>
        public string base64FileName = "";
        /// <summary>
        /// Embedded in every relay URL, as tk= or as a path segment. HideToken masks it before URLs
        /// are logged, and getCurrentFileID empties it when the server answers with status 2, 20 or
        /// 22.
        /// </summary>
        public string tokenString;
        /// <summary>
        /// Sent both inside the cookie string and as the x-asc-sid header on every request that
        /// builds the custom headers.
        /// </summary>
        public string sid = "";
        /// <summary>
        /// Used as the HMAC-SHA1 key by makeAuthorizeString. UploadFileEx1 sends it unchanged as
        /// the Authorization header, and uploadAFile_Directupload sends it through
        /// SimpleBase64.Encode as the atrz field.
        /// </summary>
        public string stringProgKey = "";
        /// <summary>
        /// Only written here, set to 100 on the failure paths of UploadBinaryFile and UploadFileEx;
        /// the success paths leave it untouched.
        /// </summary>
        public int progressValue;
        public string versionString = "";
        public string stringManufacturer = "";
        public string stringProductName = "";

        public string[] specialFolderLastChangeSeq = new string[100];
        /// <summary>
        /// Supplies webRelayURL and infoRelayURL for every request. Each WebException handler sets
        /// its inwebRelayURL_lastConnFail flag, so it must be assigned before any upload method
        /// runs.
        /// </summary>
        public RalvoRio.Yostore.ServerURL SURL1;

        /// <summary>
        /// A case-insensitive prefix of originalFilePath that decides whether a non-backup file's
        /// progress goes to the OnProcessingMySyncFolderFile key. When it is empty, every path
        /// matches.
        /// </summary>
        public string mainSyncFolderPath = "";
        /// <summary>
        /// The three lists are parallel arrays of 100 slots. UploadBinaryFile reads only the first
        /// specialFolderListCount entries, looking for the display name "BIGPACKER" and its local
        /// path.
        /// </summary>
        public string[] specialFolderIDList = new string[100];
        public string[] specialFolderDisplayList = new string[100];
        public string[] specialFolderLocalPathList = new string[100];
        /// <summary>
        /// Chooses which registry progress keys are written and which stop rules isStopOpNow
        /// applies. In uploadAFile it also adds bk=1 to the init request.
        /// </summary>
        public bool isBackup;
        public bool isFileDedup;
        public int specialFolderListCount;
        /// <summary>
        /// Adds ir=1 to the init request. For an upload on behalf of another user, that flag is
        /// replaced by igw=1 before the request is sent.
        /// </summary>
        public bool isLostFile;

        static string logpath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + Path.DirectorySeparatorChar + "BRIVERIA WebStorage" + Path.DirectorySeparatorChar;
        private RalvoRio.LogHandler logger = null;
        /// <summary>
        /// Base for the seconds-since-1970 value that postData and UploadBinaryFile pass to
        /// inlastCommand.setLastCommandData; the value is taken from local DateTime.Now.
        /// </summary>
        DateTime unix_start_time = new DateTime(1970, 1, 1);
        /// <summary>
        /// Every request builder calls AddLastCommandToHeader on it, and postData and
        /// UploadBinaryFile record their own timing into it afterwards, so it must be set before
        /// the first request.
        /// </summary>
        public RalvoRio.Yostore.LastCommandOP inlastCommand;

        /// <summary>
        /// Keeps PF, which only GetPcId2 uses, and the logger, which nearly every method calls
        /// without a null check, so a null logger fails on first use.
        /// </summary>
        public webUpload(ref WeldeBex.PublicFunction inPF, ref RalvoRio.LogHandler inlogger)
        {
            PF = inPF;
            logger = inlogger;
        }
        public string strWorkID = "";
        public string strProductFullName = "";
        public string strPanelAPFileName = "";
        public string strProductName = "";
        public bool PrivateOpenIDLogin;
        public bool PrivateSAMLLogin;
        public bool ShowAllLog = false;
        private PublicFunction PF;
        /// <summary>
        /// Created on the first call to RegistryDecode and reused after that.
        /// </summary>
        private SimpleEncrypt enc;
        /// <summary>
        /// Caches PF.GetPC_ID2() after the first non-empty result, so the lookup runs again only
        /// while it stays empty.
        /// </summary>
        private String PCID2 = "";
        /// <summary>
        /// Holds the last WebProxy built by either AddProxy overload. Other methods build their own
        /// local proxies and do not touch it.
        /// </summary>
        private WebProxy proxy = null;
        /// <summary>
        /// Lowercase hex SHA-512 of filePath, 128 characters, computed by uploadAFile. It is sent
        /// as sg, forms part of the transaction registry key, and is "" when hashing fails under
        /// FIPS.
        /// </summary>
        public String hashValue = "";
        /// <summary>
        /// Makes postData ask for a gzip-encoded reply with X-Omni-Resp-Encoding. The reply is
        /// decompressed only when its ContentEncoding actually says gzip.
        /// </summary>
        private bool UseGZIP = true;
        /// <summary>
        /// Gives the configured full product name, or the built-in default name when
        /// strProductFullName is empty.
        /// </summary>
        private string ProductFullName()
        {
            if (strProductFullName == "")
            {
                return "BRIVERIA WebStorage";
            }
            else
            {
                return strProductFullName;
            }
        }
        /// <summary>
        /// Redirects registry paths under software\obsaza\omnistore to a per-product subkey when
        /// strProductName is set. For example, with strProductName "abc",
        /// "Software\OBSAZA\OmniStore\YoStore" is lowercased and its \yostore part replaced, giving
        /// "software\obsaza\omnistore\abc". With no product name, the path is returned unchanged.
        /// </summary>
        private String GetRealProductCurrentUserRegPath(String RegPath)
        {
            String cp = RegPath;
            String Left = "software\\obsaza\\omnistore";
            if (strProductName.Length > 0)
            {
                // A path that already names the product subkey is kept as written, original case
                // included, so it is never nested twice.
                if (RegPath.ToLower().IndexOf(Left + "\\" + strProductName) >= 0)
                {
                    cp = RegPath;
                }
                else if (RegPath.ToLower().IndexOf(Left + "\\yostore") >= 0)
                {
                    cp = RegPath.ToLower().Replace(Left + "\\yostore", Left + "\\" + strProductName);
                }
                else
                {
                    // For paths not under that prefix, such as the ECAREME ones, Replace finds
                    // nothing, and only the lowercasing remains. Registry key names are
                    // case-insensitive, so the key opened is the same.
                    cp = RegPath.ToLower().Replace(Left, Left + "\\" + strProductName);
                }
            }

            return cp;
        }
        /// <summary>
        /// Opens the HKCU key for read and write with CreateSubKey, creating it if absent. On any
        /// error it logs and returns null, so callers that use the result at once throw a
        /// NullReferenceException into their own handlers.
        /// </summary>
        private Microsoft.Win32.RegistryKey Reg_GetCurrentUser(String regPath)
        {
            Microsoft.Win32.RegistryKey result = null;
            try
            {
                result = Registry.CurrentUser.CreateSubKey(regPath, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree);
            }
            catch (Exception ex)
            {
                logger.debugLog("INFO", "Reg_GetCurrentUser1 error:" + ex.Message.ToString());
            }

            return result;

        }
        /// <summary>
        /// Same as the overload above but with the permission check chosen by the caller; failures
        /// also give null.
        /// </summary>
        private Microsoft.Win32.RegistryKey Reg_GetCurrentUser(String regPath, RegistryKeyPermissionCheck RegistryKeyPermission)
        {
            Microsoft.Win32.RegistryKey result = null;
            try
            {
                result = Registry.CurrentUser.CreateSubKey(regPath, RegistryKeyPermission);
            }
            catch (Exception ex)
            {
                logger.debugLog("INFO", "Reg_GetCurrentUser2 error:" + ex.Message.ToString());
            }

            return result;
        }

        /// <summary>
        /// Masks every occurrence of the current token with "***" so URLs can be logged. A null or
        /// empty text, or an empty token, is returned as it came.
        /// </summary>
        private string HideToken(string text)
        {
            if (string.IsNullOrEmpty(text) || string.IsNullOrEmpty(tokenString))
            {
                return text;
            }
            return text.Replace(tokenString, "***");
        }

        /// <summary>
        /// Sends filePath as one multipart POST to the directupload endpoint, with the token in the
        /// URL path. The form fields travel both in the query string and in the body (see
        /// UploadFileEx1). The method returns the server's reply text, or "" when anything fails.
        /// </summary>
        public string uploadAFile_Directupload()
        {
            logger.debugLog("INFO", "uploadAFile_Directupload starts");
            string stringReadBuffer = "";
            try
            {
                NameValueCollection nvc = new NameValueCollection();
                nvc["pa"] = this.parentFolderID;
                string ParentDir = Path.GetDirectoryName(this.filePath);
                // Keeps only the last folder name. For "C:\a\b\f.txt" the directory is "C:\a\b"
                // and this gives "b"; with no backslash, LastIndexOf is -1 and the whole string is
                // kept.
                ParentDir = ParentDir.Substring(ParentDir.LastIndexOf('\\') + 1);
                nvc["d"] = HttpUtility.UrlEncode(SimpleBase64.Encode(ParentDir));
                nvc["u"] = "";
                // A fresh GUID per call, encoded and URL-encoded like the folder name, so no two
                // calls send the same pr value.
                nvc["pr"] = HttpUtility.UrlEncode(SimpleBase64.Encode(Guid.NewGuid().ToString()));
                nvc["fi"] = "system.new";
                // For uploads into another user's storage, the server gets the igw flag plus the
                // program key in an encoded atrz field; UploadFileEx1 adds the raw key as the
                // Authorization header under the same test.
                if (inUserId != userID && !string.IsNullOrEmpty(inUserId))
                {
                    logger.debugLog("INFO", "uploadAFile_Directupload sid:" + sid);
                    nvc["igw"] = "1";
                    nvc["atrz"] = HttpUtility.UrlEncode(SimpleBase64.Encode(stringProgKey));
                }

                // The token is part of the URL path here, which is why UploadFileEx1 logs the URL
                // only through HideToken.
                string DirectUploadURL = SURL1.webRelayURL + "/webrelay/directupload/" + this.tokenString + "/";
                stringReadBuffer = UploadFileEx1(filePath, DirectUploadURL, "", fileName, "", nvc, null);
            }
            catch (Exception error)
            {
                logger.debugLog("ERROR", "uploadAFile_Directupload error:" + error.Message);
            }
            finally
            {
                logger.debugLog("INFO", "uploadAFile_Directupload end");
            }

            return stringReadBuffer;
        }

        /// <summary>
        /// Sends at most 20 characters of the machine name: a 25-character name is cut to its first
        /// 20 before SimpleBase64.Encode is applied.
        /// </summary>
        internal string GetMachineName()
        {
            String machineName = System.Environment.MachineName.ToString();
            if (machineName.Length > 20)
            {
                machineName = machineName.Substring(0, 20);
            }

            return SimpleBase64.Encode(machineName);
        }
        /// <summary>
        /// Builds a multipart/form-data POST by hand. The querystring pairs are appended to the URL
        /// and also written as form fields, and they are followed by one file part that streams
        /// uploadfile in 4 KB reads. The method returns the reply text, or "" on any error, and the
        /// cookies argument is not used.
        /// </summary>
        private string UploadFileEx1(string uploadfile, string url, string fileFormName, string fileName, string contenttype, NameValueCollection querystring, CookieContainer cookies)
        {
            logger.debugLog("INFO", "UploadFileEx starts");
            try
            {
                if ((fileFormName == null) ||
                    (fileFormName.Length == 0))
                {
                    fileFormName = "file";
                }

                if ((contenttype == null) ||
                    (contenttype.Length == 0))
                {
                    contenttype = "application/octet-stream";
                }
                // Joins the pairs without further encoding, so values must arrive already
                // URL-encoded. For pa=5 and fi=system.new the result is "?pa=5&fi=system.new", and
                // with no pairs the URL just ends in "?".
                String fulll = "?";
                if (querystring != null)
                {
                    foreach (string key in querystring.Keys)
                    {
                        if (fulll != "?")
                        {
                            fulll = fulll + @"&";
                        }
                        fulll = fulll + key + @"=" + querystring.Get(key);

                    }
                }
                Uri uri = new Uri(url);
                // The tick count in hex gives a boundary that changes on each call; it must not
                // appear inside the file data or the form values.
                string boundary = "----------" + DateTime.Now.Ticks.ToString("x");
                HttpWebRequest webrequest = (HttpWebRequest)WebRequest.Create(uri + fulll);

                string strHeaderCookie = "Cookie=OMNISTORE_VER=1_0;";
                strHeaderCookie = inlastCommand.AddLastCommandToHeader(strHeaderCookie);
                // The cookie string carries the client version, device maker and model, the OS
                // major and minor version separated by a space, and the sid, after whatever
                // AddLastCommandToHeader has added about the previous request.
                strHeaderCookie = strHeaderCookie + ";c=0;v=" + versionString + ";BRIVETIX_MANU=" + stringManufacturer + ";BRIVETIX_PROD=" + stringProductName + ";OS_VER=" + Convert.ToString(Environment.OSVersion.Version.Major) + @" " + Convert.ToString(Environment.OSVersion.Version.Minor) + ";sid=" + sid;
                strHeaderCookie = strHeaderCookie + ";rand=" + System.DateTime.Now.Ticks;  //For the Proxy, must always request different thing.
                webrequest.Headers.Add("Cookie", strHeaderCookie);
                webrequest.Headers.Add("x-asc-sid", sid);
                // In this header the OS version is written as "major.minor", unlike the
                // space-separated form in the cookie.
                webrequest.Headers.Add("x-asc-os-version", Convert.ToString(Environment.OSVersion.Version.Major) + @"." + Convert.ToString(Environment.OSVersion.Version.Minor));
                webrequest.Headers.Add("x-asc-sid-version", versionString);
                webrequest.Headers.Add("x-asc-device-name", this.GetMachineName());
                webrequest.Headers.Add("x-asc-device-maker", stringManufacturer);
                webrequest.Headers.Add("x-asc-device-model", stringProductName);


                if (inUserId != userID && !string.IsNullOrEmpty(inUserId))
                {
                    // Here the program key is sent unchanged as Authorization, while uploadAFile,
                    // UploadBinaryFile and postData send a signed string from makeAuthorizeString.
                    webrequest.Headers.Add("Authorization", stringProgKey);
                }

                webrequest.ContentType = "multipart/form-data; boundary=" + boundary;
                webrequest.Method = "POST";
                // -1 is Timeout.Infinite, so the request stream and the response wait without a
                // time limit, which lets large files take as long as they need.
                webrequest.Timeout = -1;

                string useProxy = "";
                string proxyUID = "";
                string proxyPassword = "";
                string proxyUrl = "";
                string proxyPort = "";
                string proxyDomain = "";

                Microsoft.Win32.RegistryKey regkeyx = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"));

                // A missing value comes back as null, and Convert.ToInt32(null) gives 0, so only a
                // null key, a non-numeric speed or a non-string value throws. Because the speed is
                // read first, a bad speed value skips all the proxy reads and leaves the defaults
                // below.
                try
                {
                    int uploadSpeedInKbps = Convert.ToInt32((String)regkeyx.GetValue("UploadSpeedInKbps"));
                    useProxy = (String)regkeyx.GetValue("UseProxy");
                    proxyUID = (String)regkeyx.GetValue("ProxyUID");
                    proxyPassword = (String)regkeyx.GetValue("ProxyPassword");
                    proxyUrl = (String)regkeyx.GetValue("ProxyUrl");
                    proxyPort = (String)regkeyx.GetValue("ProxyPort");
                }
                catch
                {
                    // On a read failure this method falls back to "A", the system default proxy,
                    // whereas AddProxy, postData and UploadFileEx fall back to "N", no proxy. A
                    // UseProxy value that is simply absent is null and ends up with no proxy.
                    useProxy = "A";
                    proxyUID = "";
                    proxyPassword = "";
                    proxyUrl = "";
                    proxyPort = "";
                }

                if (useProxy == "Y")
                {
                    // Expect100Continue is a process-wide ServicePointManager setting, so choosing
                    // a manual proxy once turns off the 100-continue handshake for every later
                    // request in the process.
                    ServicePointManager.Expect100Continue = false;
                    WebProxy wp = new WebProxy("http://" + proxyUrl + ":" + proxyPort + "/");
                    if (!String.IsNullOrEmpty(proxyUID))
                    {
                        NetworkCredential nc = new NetworkCredential(proxyUID, proxyPassword);
                        if (proxyDomain.Length > 0)
                        {
                            nc.Domain = proxyDomain;
                        }
                        wp.Credentials = nc;

                    }
                    webrequest.Proxy = wp;
                }
                else if (useProxy == "A")
                {
                    webrequest.Proxy = WebRequest.DefaultWebProxy;
                }
                else
                {
                    webrequest.Proxy = null;
                }

                // Each pair becomes its own form part: a boundary line, a Content-Disposition
                // naming the key, a blank line, the value, then CRLF.
                StringBuilder sb = new StringBuilder();
                if (querystring != null)
                {
                    foreach (string key in querystring.Keys)
                    {
                        sb.Append("--");
                        sb.Append(boundary);
                        sb.Append("\r\n");
                        sb.Append("Content-Disposition: form-data; name=\"");
                        sb.Append(key);
                        sb.Append("\"");
                        sb.Append("\r\n\r\n");
                        sb.Append(querystring.Get(key));
                        sb.Append("\r\n");
                    }
                }
                // The file part's header ends with an empty line, after which the raw file bytes
                // follow directly on the request stream.
                sb.Append("--");
                sb.Append(boundary);
                sb.Append("\r\n");
                sb.Append("Content-Disposition: form-data; name=\"");
                sb.Append(fileFormName);
                sb.Append("\"; filename=\"");
                sb.Append(fileName);
                sb.Append("\"");
                sb.Append("\r\n");
                sb.Append("Content-Type: ");
                sb.Append(contenttype);
                sb.Append("\r\n");
                sb.Append("\r\n");

                string postHeader = sb.ToString();
                byte[] postHeaderBytes = Encoding.UTF8.GetBytes(postHeader);
                // Written after the file bytes. Its leading CRLF ends the file data before the
                // boundary line.
                byte[] boundaryBytes = Encoding.ASCII.GetBytes("\r\n--" + boundary + "\r\n");

                FileStream fileStream = null;
                long contentLength = 0;
                byte[] buffer = new byte[0];

                // With no file, only the part headers and the closing boundary are sent.
                // ContentLength must equal exactly the bytes written, or the request fails when
                // the stream is closed or the response is requested.
                if (string.IsNullOrEmpty(uploadfile))
                {
                    contentLength = postHeaderBytes.Length + boundaryBytes.Length;
                }
                else
                {
                    fileStream = new FileStream(uploadfile, FileMode.Open, FileAccess.Read);
                    contentLength = postHeaderBytes.Length + fileStream.Length + boundaryBytes.Length;
                    // The buffer is never larger than the file, and a zero-length file gets a
                    // zero-length buffer, so the read loop ends at once.
                    buffer = new byte[(int)Math.Min(4096L, fileStream.Length)];
                }

                webrequest.ContentLength = contentLength;
                // ContentLength has to be set before GetRequestStream; the body is then written in
                // three pieces: part headers, file data, boundary.
                Stream postStream = webrequest.GetRequestStream();


                postStream.Write(postHeaderBytes, 0, postHeaderBytes.Length);

                if (fileStream != null)
                {
                    int bytesRead = 0;
                    int writeStart = 0;
                    int progressStart = 0;

                    while ((bytesRead = fileStream.Read(buffer, 0, buffer.Length)) != 0)
                    {
                        // Write the file data directly to the Stream, rather than serializing it to a string.

                        writeStart = writeStart + bytesRead;
                        if (writeStart - progressStart > 102400)
                        {
                            progressStart = writeStart;
                        }

                        postStream.Write(buffer, 0, bytesRead);
                    }
                }

                postStream.Write(boundaryBytes, 0, boundaryBytes.Length);

                // The response is requested only after the whole body is written; its text is
                // returned unchanged to uploadAFile_Directupload.
                StreamReader responseReader = new StreamReader(webrequest.GetResponse().GetResponseStream());
                logger.debugLog("INFO", "uploadAFile_Directupload webrequest url" + HideToken(url));

                string stringWriteBuffer = responseReader.ReadToEnd();
                logger.debugLog("INFO", "uploadAFile_Directupload rstr len" + stringWriteBuffer.Length);

                if (fileStream != null)
                {
                    fileStream.Close();
                }
                regkeyx.Close();
                regkeyx = null;
                return stringWriteBuffer;
            }
            catch (System.Net.WebException wex)
            {
                // Marks the relay connection as failed for the caller. A 403 reply ends the
                // session through CallApiStatus2OP, and every web error gives an empty result.
                this.SURL1.inwebRelayURL_lastConnFail = true;
                if (wex.Status == System.Net.WebExceptionStatus.ProtocolError && wex.Response != null && ((HttpWebResponse)wex.Response).StatusCode == System.Net.HttpStatusCode.Forbidden)
                {
                    CallApiStatus2OP();
                }

                return "";
            }
            catch (Exception ex)
            {
                logger.debugLog("ERROR", "uploadfileex web error:" + ex.Message + "\n" + ex.StackTrace);
                return "";
            }
        }

        /// <summary>
        /// Signs the ASCII bytes of inString with HMAC-SHA1 keyed by the ASCII bytes of key and
        /// returns the plain Base64 digest. Unlike doHMacSH1, the result is not URL-encoded.
        /// </summary>
        public String HMACSHA1Encode(String key, string inString)
        {
            HMACSHA1 myhmacsha1 = new HMACSHA1(ASCIIEncoding.ASCII.GetBytes(key));
            return Convert.ToBase64String(myhmacsha1.ComputeHash(ASCIIEncoding.ASCII.GetBytes(inString)));
        }

        /// <summary>
        /// Returns the milliseconds between 1970-01-01 and the DateTime passed in, used as it is,
        /// rounded to a whole number by Convert.ToInt64 and returned as a double.
        /// makeAuthorizeString uses it for both nonce and timestamp.
        /// </summary>
        public static double GetTimestamp(DateTime now)
        {
            TimeSpan hourOffset = TimeZone.CurrentTimeZone.GetUtcOffset(DateTime.Now);

            DateTime unixStartTime = new DateTime(1970, 1, 1);
            TimeSpan span = now.Subtract(unixStartTime);
            return Convert.ToInt64(span.TotalMilliseconds);
        }
        /// <summary>
        /// HMAC-SHA1 over the UTF-8 bytes of input with a UTF-8 key, then Base64, then URL-encoded
        /// with uppercase escapes, so characters such as '+', '/' and '=' become %2B, %2F and %3D.
        /// </summary>
        public static string doHMacSH1(string input, string key)
        {
            string sig = "";

            using (HMACSHA1 hmac = new HMACSHA1(Encoding.UTF8.GetBytes(key)))
            {
                sig = UrlEncodeUpperCase(Convert.ToBase64String(hmac.ComputeHash(Encoding.UTF8.GetBytes(input))));
            }

            return sig;
        }
        /// <summary>
        /// HttpUtility.UrlEncode writes lowercase escapes and turns spaces into '+'; the regex
        /// raises only the hex digits of each escape. For example, "a+b/c=" becomes "a%2bb%2fc%3d"
        /// and then "a%2Bb%2Fc%3D".
        /// </summary>
        public static string UrlEncodeUpperCase(string value)
        {
            value = HttpUtility.UrlEncode(value);
            return Regex.Replace(value, "(%[0-9a-f][0-9a-f])", match => match.ToString().ToUpper());
        }
        /// <summary>
        /// Builds the signed Authorization value for requests made on behalf of another user. The
        /// same millisecond count T serves as nonce and timestamp, the parameter string is signed
        /// with stringProgKey, and the result is a comma-separated list of quoted fields.
        /// </summary>
        public String makeAuthorizeString()
        {
            String method = "HMAC-SHA1";
            String post_timestamp2 = Convert.ToString(GetTimestamp(DateTime.Now));

            String post_nonce = post_timestamp2;

            StringBuilder buffer = new StringBuilder();

            // With T as the timestamp, the base string is
            // "nonce=T&signature_method=HMAC-SHA1&timestamp=T". The signature covers this exact
            // text after URL-encoding, so changing the order or spelling of the parameters changes
            // the signature.
            buffer.Append("nonce=").Append(post_nonce).Append("&").Append("signature_method=").Append(method).Append("&").Append("timestamp=").Append(post_timestamp2);


            String key = stringProgKey;
            // The whole base string is URL-encoded first, so '=' and '&' become %3D and %26, and
            // doHMacSH1 then signs and URL-encodes the digest.
            String signature = doHMacSH1(UrlEncodeUpperCase(buffer.ToString()), key);

            buffer = new StringBuilder();

            // The result reads signature_method="HMAC-SHA1",timestamp="T",nonce="T",signature="S",
            // where S is the URL-encoded signature.
            buffer.Append("signature_method=\"").Append(method).Append("\",");
            buffer.Append("timestamp=\"").Append(post_timestamp2).Append("\",");
            buffer.Append("nonce=\"").Append(post_nonce).Append("\",");
            buffer.Append("signature=\"").Append(signature).Append("\"");



            return buffer.ToString();
        }
        /// <summary>
        /// Decodes a registry value according to its prefix. "Encrypt2:" uses the key from
        /// GetPcId2, while "Encrypt:" and unprefixed values use the pcid argument. Each value is
        /// passed to StringDecrypt twice, first with the key and then with the one-argument
        /// overload. Any exception gives "".
        /// </summary>
        private string RegistryDecode(String pcid, String value)
        {

            if (enc == null)
            {
                enc = new SimpleEncrypt();
            }
            try
            {
                if (value.StartsWith("Encrypt2:"))
                {
                    // Drops the 9-character prefix and keeps the rest; the "Encrypt:" branch below
                    // does the same with 8 characters.
                    value = value.Substring(9, value.Length - "Encrypt2:".Length);
                    value = enc.StringDecrypt(enc.StringDecrypt(value, GetPcId2()));
                }
                else if (value.StartsWith("Encrypt:"))
                {
                    value = value.Substring(8, value.Length - "Encrypt:".Length);
                    value = enc.StringDecrypt(enc.StringDecrypt(value, pcid));
                }
                else
                {
                    value = enc.StringDecrypt(enc.StringDecrypt(value, pcid));
                }
                return value;
            }
            catch
            {
                return "";
            }

        }
        /// <summary>
        /// Derives a 16-character machine ID from the PNP device ID, or from the processor ID when
        /// that is empty. Longer IDs keep their last 16 characters. An empty ID stays empty, which
        /// also keeps the doubling loop from running forever on "".
        /// </summary>
        private String GetPcId()
        {
            String resid = WmiHandler.getPNPDeviceID();
            if (resid.Length == 0)
            {
                resid = WmiHandler.getProcessorId();
            }
            if (resid.Length > 0)
            {
                if (resid.Length > 16)
                {
                    resid = resid.Substring(resid.Length - 16, 16);
                }
                else
                {
                    // Shorter IDs are repeated until they reach 16 characters. For "ABC123": 6,
                    // then 12, then 24 characters, and the first 16 give "ABC123ABC123ABC1".
                    while (resid.Length < 16)
                    {
                        resid += resid;
                    }
                    resid = resid.Substring(0, 16);
                }
            }
            return resid;
        }
        /// <summary>
        /// Fetches the second machine ID from PF once and then serves it from PCID2.
        /// </summary>
        private String GetPcId2()
        {
            if (String.IsNullOrEmpty(PCID2))
            {
                PCID2 = PF.GetPC_ID2();
            }
            return PCID2;
        }
        /// <summary>
        /// Handles a rejected session, which is reached on HTTP 403 or on propfind status 2. The
        /// method clears stored credentials and calls Application.Exit. Which values it clears
        /// depends on the login type, as the steps below show.
        /// </summary>
        internal void CallApiStatus2OP()
        {
            String tpw = "";
            Microsoft.Win32.RegistryKey regkeyrr = null;
            try
            {
                regkeyrr = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree);
                // OIDRR is decoded with the key from GetPcId; if the key cannot be opened or the
                // value cannot be decoded, tpw stays "" and the SAML test below fails.
                tpw = RegistryDecode(GetPcId(), (String)regkeyrr.GetValue("OIDRR", ""));

            }
            catch
            {
            }
            // OpenID logins, and SAML logins with a stored OIDRR value, lose their saved OIDRR and
            // USERPASSWORD. All other logins keep these values and lose only the per-user backup
            // token below.
            if (this.PrivateOpenIDLogin || (this.PrivateSAMLLogin && !String.IsNullOrEmpty(tpw)))
            {
                regkeyrr = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree);
                regkeyrr.SetValue("OIDRR", "");
                regkeyrr.SetValue("USERPASSWORD", "");
                regkeyrr = null;
                logger.debugLog("Error", "WU CallApiStatus2OP End App1");
                // Application.Exit asks the Windows Forms message loops to close and then returns.
                // The calling upload code keeps running until it unwinds, which is why
                // getCurrentFileID also clears tokenString after this call.
                System.Windows.Forms.Application.Exit();
                return;
            }


            // The per-user BackupSetting key is opened under ECAREME, not OBSAZA, and its Token
            // value is emptied.
            regkeyrr = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\ECAREME\\OmniStore\\YoStore\\" + userID + "\\BackupSetting"), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree);
            regkeyrr.SetValue("Token", "");
            regkeyrr = null;
            logger.debugLog("Error", "WU CallApiStatus2OP End App2");
            System.Windows.Forms.Application.Exit();
        }
        /// <summary>
        /// Clears OIDRR, USERPASSWORD and the per-user Token, sets a flag that tells the next start
        /// why, and asks the application to exit. Type "20" sets PasswordTimeout, while "22" and
        /// any other type set NeedResetPassword. Registry errors are swallowed, but the exit call
        /// still happens.
        /// </summary>
        internal void CallApiStatusNeedResetPwd(String inType)
        {
            try
            {
                Microsoft.Win32.RegistryKey regkeyrr = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree);
                regkeyrr.SetValue("OIDRR", "");
                regkeyrr.SetValue("USERPASSWORD", "");
                if (inType == "22")
                {
                    regkeyrr.SetValue("NeedResetPassword", "1");
                }
                else if (inType == "20")
                {
                    regkeyrr.SetValue("PasswordTimeout", "1");
                }
                else
                {
                    regkeyrr.SetValue("NeedResetPassword", "1");
                }

                regkeyrr = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\ECAREME\\OmniStore\\YoStore\\" + userID + "\\BackupSetting"), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree);
                regkeyrr.SetValue("Token", "");
                regkeyrr = null;
            }
            catch
            {
            }
            logger.debugLog("Error", "WU CallApiStatusNeedResetPwd End App1");
            System.Windows.Forms.Application.Exit();
        }
        /// <summary>
        /// Applies the registry proxy setting to an HttpWebRequest: "Y" builds a manual HTTP proxy
        /// from ProxyUrl and ProxyPort, with credentials when ProxyUID is set, and "A" uses the
        /// system default. Any other value, a missing value or a read failure removes the proxy.
        /// The built proxy is also kept in the proxy field.
        /// </summary>
        public void AddProxy(ref HttpWebRequest wc)
        {
            Microsoft.Win32.RegistryKey regkey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"));
            string useProxy = "";
            string proxyUID = "";
            string proxyPassword = "";
            string proxyUrl = "";
            string proxyPort = "";
            string proxyDomain = "";
            try
            {
                int uploadSpeedInKbps = Convert.ToInt32((String)regkey.GetValue("UploadSpeedInKbps"));
                // As in UploadFileEx1, the speed is parsed first, so a non-numeric
                // UploadSpeedInKbps value throws, skips these reads and falls back to no proxy.
                useProxy = (String)regkey.GetValue("UseProxy");
                proxyUID = (String)regkey.GetValue("ProxyUID");
                proxyPassword = (String)regkey.GetValue("ProxyPassword");
                proxyUrl = (String)regkey.GetValue("ProxyUrl");
                proxyPort = (String)regkey.GetValue("ProxyPort");
            }
            catch
            {
                useProxy = "N";
                proxyUID = "";
                proxyPassword = "";
                proxyUrl = "";
                proxyPort = "";
            }

            if (useProxy == "Y")
            {
                // This changes the process-wide ServicePointManager flag, not just this request.
                ServicePointManager.Expect100Continue = false;
                String pura = "http://" + proxyUrl + ":" + proxyPort + "/";
                this.proxy = new WebProxy(pura);
                if (!String.IsNullOrEmpty(proxyUID))
                {
                    NetworkCredential nc = new NetworkCredential(proxyUID, proxyPassword);
                    if (proxyDomain.Length > 0)
                    {
                        nc.Domain = proxyDomain;
                    }
                    this.proxy.Credentials = nc;

                }
                wc.Proxy = this.proxy;
            }
            else if (useProxy == "A")
            {
                wc.Proxy = WebRequest.DefaultWebProxy;
            }
            else
            {
                wc.Proxy = null;
            }
        }
        /// <summary>
        /// Same registry-driven proxy choice as the HttpWebRequest overload, for a WebClient.
        /// uploadAFile calls it again before the finish request, re-reading the registry each time.
        /// </summary>
        public void AddProxy(ref WebClient wc)
        {
            Microsoft.Win32.RegistryKey regkey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"));

            string useProxy = "";
            string proxyUID = "";
            string proxyPassword = "";
            string proxyUrl = "";
            string proxyPort = "";
            string proxyDomain = "";
            try
            {
                int uploadSpeedInKbps = Convert.ToInt32((String)regkey.GetValue("UploadSpeedInKbps"));
                useProxy = (String)regkey.GetValue("UseProxy");
                proxyUID = (String)regkey.GetValue("ProxyUID");
                proxyPassword = (String)regkey.GetValue("ProxyPassword");
                proxyUrl = (String)regkey.GetValue("ProxyUrl");
                proxyPort = (String)regkey.GetValue("ProxyPort");
            }
            catch
            {
                useProxy = "N";
                proxyUID = "";
                proxyPassword = "";
                proxyUrl = "";
                proxyPort = "";
            }

            if (useProxy == "Y")
            {
                ServicePointManager.Expect100Continue = false;
                String pura = "http://" + proxyUrl + ":" + proxyPort + "/";
                this.proxy = new WebProxy(pura);
                if (!String.IsNullOrEmpty(proxyUID))
                {
                    NetworkCredential nc = new NetworkCredential(proxyUID, proxyPassword);
                    if (proxyDomain.Length > 0)
                    {
                        nc.Domain = proxyDomain;
                    }
                    this.proxy.Credentials = nc;

                }
                wc.Proxy = this.proxy;
            }
            else if (useProxy == "A")
            {
                wc.Proxy = WebRequest.DefaultWebProxy;
            }
            else
            {
                wc.Proxy = null;
            }
        }
        /// <summary>
        /// Uploads filePath in three server calls: initbinaryupload reserves a transaction or
        /// reports a duplicate, resumebinaryupload sends the bytes from the server's offset, and
        /// finishbinaryupload commits. The method returns the server's last reply text, a made-up
        /// finish reply for a duplicate, or "&lt;status&gt;999&lt;/status&gt;" when it gives up.
        /// The transaction ID is kept in the registry from init to finish so a later attempt can
        /// resume.
        /// </summary>
        public string uploadAFile()
        {
            Boolean isFips = false;
            String stringBuffer = "";
            String transID = "";
            String fileServerCurrentChecksumValue = "";
            long offset = 0;
            XmlDocument xmldoc = new XmlDocument();
            xmldoc.XmlResolver = null;
            WebClient wc = null;

            try
            {
                logger.debugLog("INFO", "upload a file start:" + this.originalFilePath);
                logger.debugLog("INFO", "upload a file ShowAllLog:" + this.ShowAllLog.ToString());
                // Marks the file as being indexed in the progress keys while the hash is computed;
                // it is set back to "0" once the hash is done or has failed.
                this.updateIndexingStatus("1");

                // If the file cannot be opened, the outer catch logs the error and the method
                // returns "<status>999</status>".
                FileStream fs = new FileStream(this.filePath, System.IO.FileMode.Open);
                DateTime st = DateTime.Now;
                try
                {
                    byte[] retVal = null;
                    // Hashes the whole file before any network call. For example, a file whose
                    // 64-byte digest begins 0xAB 0x01 gets a hashValue that begins "ab01".
                    SHA512Managed SHA512Managed1 = new SHA512Managed();
                    retVal = SHA512Managed1.ComputeHash(fs);
                    this.hashValue = BitConverter.ToString(retVal).Replace("-", "").ToLower();
                }
                catch (Exception e2)
                {
                    // When the exception message contains " FIPS ", the SHA-512 class is blocked
                    // by the system policy. The upload then goes on without a checksum, and the
                    // finish request omits efu=1.
                    if (e2.Message.IndexOf(" FIPS ") > 0)
                    {
                        isFips = true;
                        logger.debugLog("INFO", "SHA512 Error FIPS - Pass checksum check!");
                    }

                    this.hashValue = "";
                    logger.debugLog("INFO", "SHA512 Error So Pass SHA512:" + e2.Message);
                }
                this.updateIndexingStatus("0");

                fs.Close();
                DateTime et = DateTime.Now;

                // A failed hash that is not a FIPS block stops the upload before anything is sent.
                if ((String.IsNullOrEmpty(this.hashValue)) && (!isFips))
                {
                    logger.debugLog("ERROR", "Not FIPS but checksum is null! sec:" + (new TimeSpan(et.Ticks - st.Ticks)).TotalSeconds);
                    return "<status>999</status>";
                }


                // Looks up a transaction saved by an earlier interrupted attempt on the same path
                // with the same content; a changed file has a different hash and so finds none.
                transID = getTransID(this.originalFilePath, this.hashValue);

                logger.debugLog("INFO", "got transaction ID:" + transID);

                wc = new WebClient();
                this.AddProxy(ref wc);

                String strFileIDAdd = "";
                // Only a real server file ID is sent as fi; "" and "system.new" send nothing, so
                // the server treats the upload as a new file.
                if ((this.fileID != "") && (this.fileID != "system.new"))
                {
                    strFileIDAdd = "&fi=" + this.fileID;
                }

                String strTransIDAdd = "";
                if (transID != "")
                {
                    strTransIDAdd = "&tx=" + transID;
                }

                String strBackupAdd = "";
                if (this.isBackup == true)
                {
                    strBackupAdd = "&bk=1";
                }
                String strLostFileAdd = "";
                if (this.isLostFile)
                {
                    logger.debugLog("INFO", "L files:" + this.fileID);
                    strLostFileAdd = "&ir=1";
                }


                // For another user's storage, this assignment replaces any &ir=1 set just above
                // with &igw=1. The signed Authorization header is added here and stays on the
                // WebClient until the headers are cleared before finish.
                if (inUserId != userID && !string.IsNullOrEmpty(inUserId))
                {
                    strLostFileAdd = "&igw=1";
                    string strRealAuthorize = makeAuthorizeString();
                    wc.Headers.Add("Authorization", strRealAuthorize);
                }


                string strHeaderCookie = "Cookie=OMNISTORE_VER=1_0;";
                strHeaderCookie = inlastCommand.AddLastCommandToHeader(strHeaderCookie);
                strHeaderCookie = strHeaderCookie + ";c=0;v=" + versionString + ";BRIVETIX_MANU=" + stringManufacturer + ";BRIVETIX_PROD=" + stringProductName + ";OS_VER=" + Convert.ToString(Environment.OSVersion.Version.Major) + @" " + Convert.ToString(Environment.OSVersion.Version.Minor) + ";sid=" + sid;
                strHeaderCookie = strHeaderCookie + ";rand=" + System.DateTime.Now.Ticks;  //For the Proxy, must always request different thing.
                wc.Headers.Add("Cookie", strHeaderCookie);
                wc.Headers.Add("x-asc-sid", sid);
                wc.Headers.Add("x-asc-os-version", Convert.ToString(Environment.OSVersion.Version.Major) + @"." + Convert.ToString(Environment.OSVersion.Version.Minor));
                wc.Headers.Add("x-asc-sid-version", versionString);
                wc.Headers.Add("x-asc-device-name", this.GetMachineName());
                wc.Headers.Add("x-asc-device-maker", stringManufacturer);
                wc.Headers.Add("x-asc-device-model", stringProductName);


                string initURL = "";
                if (ShowAllLog)
                {
                    logger.debugLog("INFO", "Upload File Start !! - " + this.fileName); ;
                }
                // The init request carries the token, the encoded name, the attributes, the
                // current file size, the parent ID, the hash as sg, and the optional fi, bk, tx
                // and ir or igw parts. The server answers with XML holding a status and, on
                // success, transid, offset and possibly fileid or latestchecksum.
                initURL = this.SURL1.webRelayURL + "/webrelay/initbinaryupload/?tk=" + this.tokenString + "&na=" + HttpUtility.UrlEncode(this.base64FileName) + "&at=" + HttpUtility.UrlEncode(this.attributeString) + "&fs=" + Convert.ToString(getFileSize(this.filePath)) + "&pa=" + this.parentFolderID + "&sg=" + this.hashValue + strFileIDAdd + strBackupAdd + strTransIDAdd + strLostFileAdd;
                if (ShowAllLog)
                {
                    logger.debugLog("INFO", "Upload File Url - " + HideToken(initURL));
                }
                // A web error is not rethrown. stringBuffer keeps "", the XML load fails, and the
                // status check below clears the saved transaction and returns "".
                try
                {
                    stringBuffer = wc.DownloadString(initURL);

                }
                catch (System.Net.WebException wex)
                {
                    this.SURL1.inwebRelayURL_lastConnFail = true;
                    if (wex.Status == System.Net.WebExceptionStatus.ProtocolError && wex.Response != null && ((HttpWebResponse)wex.Response).StatusCode == System.Net.HttpStatusCode.Forbidden)
                    {
                        CallApiStatus2OP();
                    }
                }
                if (ShowAllLog)
                {
                    logger.debugLog("INFO", "Upload File initbinaryupload send 1:" + stringBuffer);
                }
                try
                {
                    // A reply that is not XML is only logged here. The decision is made by the
                    // substring tests on the raw reply, and xmldoc is read only after status 0 is
                    // found.
                    xmldoc.LoadXml(stringBuffer);
                }
                catch
                {
                    logger.debugLog("INFO", "initbinaryupload load xml error");
                }
                // Status 214 means the fi sent did not fit, and the file ID is looked up again by
                // parent and name. If the lookup gives "" or "system.new", the earlier fi part is
                // kept. The init request is then retried once with the new URL.
                if (stringBuffer.IndexOf("<status>214</status>") != -1)
                {
                    // check if the fileid is already changed.
                    this.fileID = this.getCurrentFileID(this.parentFolderID, this.fileName);
                    if ((this.fileID != "") && (this.fileID != "system.new"))
                    {
                        strFileIDAdd = "&fi=" + this.fileID;
                    }
                    initURL = this.SURL1.webRelayURL + "/webrelay/initbinaryupload/?tk=" + this.tokenString + "&na=" + HttpUtility.UrlEncode(this.base64FileName) + "&at=" + HttpUtility.UrlEncode(this.attributeString) + "&fs=" + Convert.ToString(getFileSize(this.filePath)) + "&pa=" + this.parentFolderID + "&sg=" + this.hashValue + strFileIDAdd + strBackupAdd + strTransIDAdd + strLostFileAdd;
                    if (ShowAllLog)
                    {
                        logger.debugLog("INFO", "Upload File initbinaryupload url:" + HideToken(initURL));
                    }
                    try
                    {
                        stringBuffer = wc.DownloadString(initURL);
                    }
                    catch (System.Net.WebException wex)
                    {
                        this.SURL1.inwebRelayURL_lastConnFail = true;
                        if (wex.Status == System.Net.WebExceptionStatus.ProtocolError && wex.Response != null && ((HttpWebResponse)wex.Response).StatusCode == System.Net.HttpStatusCode.Forbidden)
                        {
                            CallApiStatus2OP();
                        }
                    }
                    try
                    {
                        xmldoc.LoadXml(stringBuffer);
                    }
                    catch
                    {
                        logger.debugLog("INFO", "initbinaryupload load xml error");
                    }
                    if (ShowAllLog)
                    {
                        logger.debugLog("INFO", "Upload File initbinaryupload send 2:" + stringBuffer);
                    }
                }

                // Any reply without status 0, including an empty one after a web error, drops the
                // saved transaction and is returned to the caller unchanged.
                if (stringBuffer.IndexOf("<status>0</status>") == -1)
                {
                    if (ShowAllLog)
                    {
                        logger.debugLog("ERROR", "initbinaryupload error:" + stringBuffer);
                    }
                    this.setTransID(this.originalFilePath, this.hashValue, "");
                    wc = null;
                    if (ShowAllLog)
                    {
                        logger.debugLog("INFO", "Upload File initbinaryupload Fail - " + this.fileName);
                    }
                    return stringBuffer;
                }

                logger.debugLog("INFO", "init ok");

                XmlNodeList xmlnode = xmldoc.SelectNodes("initbinaryupload");

                try
                {
                    fileServerCurrentChecksumValue = xmlnode.Item(0).SelectNodes("fileid").Item(0).InnerText;
                }
                catch
                {
                    fileServerCurrentChecksumValue = "";
                }
                // A fileid in the init reply means the server already holds identical content. A
                // finish reply with status 0 and that ID is built locally and returned, and no
                // bytes are sent.
                if (fileServerCurrentChecksumValue != "")
                {
                    logger.debugLog("INFO", "file dedup");
                    stringBuffer = "<finishbinaryupload><status>0</status><fileid>" + fileServerCurrentChecksumValue + "</fileid></finishbinaryupload>";
                    wc = null;
                    if (ShowAllLog)
                    {
                        logger.debugLog("INFO", "Upload File dedup !! - " + this.fileName); ;
                    }
                    return stringBuffer;
                }

                try
                {
                    // A missing or non-numeric offset means start from byte 0.
                    offset = System.Convert.ToInt64(xmlnode.Item(0).SelectNodes("offset").Item(0).InnerText);
                }
                catch
                {
                    offset = 0;
                }

                // transid is required. If it is missing, Item(0) is null, the outer catch logs the
                // error, and the method returns "<status>999</status>".
                transID = xmlnode.Item(0).SelectNodes("transid").Item(0).InnerText;

                // For an existing file, the server's latest checksum is kept and sent back as lsg
                // at finish. For a new file the variable stays "".
                if (this.fileID != "" && this.fileID != "system.new")
                {

                    try
                    {
                        fileServerCurrentChecksumValue = xmlnode.Item(0).SelectNodes("latestchecksum").Item(0).InnerText;
                    }
                    catch
                    {
                        fileServerCurrentChecksumValue = "";
                    }
                }

                // Saves the transaction before sending data, so an interrupted send can later
                // resume with tx= and the server's offset.
                setTransID(this.originalFilePath, this.hashValue, transID);
                logger.debugLog("INFO", "set transaction ok");

                // From here on this variable carries only the igw flag, because the data and
                // finish URLs take no ir part.
                if (inUserId != userID && !string.IsNullOrEmpty(inUserId))
                {
                    strLostFileAdd = "&igw=1";
                }
                else
                {
                    strLostFileAdd = "";
                }

                long currentFileSize = getFileSize(this.filePath);

                // Bytes are sent when the server has none yet or holds fewer than the file has
                // now. With a 1000-byte file and offset 400, bytes 400 to 999 go out; with offset
                // 1000 the send step is skipped and finish is called at once.
                if (offset == 0 || currentFileSize > offset)
                {
                    if (ShowAllLog)
                    {
                        logger.debugLog("INFO", "Upload File send data start - " + this.fileName); ;
                    }
                    try
                    {
                        String resumebinaryuploadUrl = "";
                        resumebinaryuploadUrl = this.SURL1.webRelayURL + "/webrelay/resumebinaryupload/?tk=" + this.tokenString + "&tx=" + transID + strLostFileAdd;
                        if (ShowAllLog)
                        {
                            logger.debugLog("INFO", "Upload File resumebinaryuploadUrl - " + HideToken(resumebinaryuploadUrl));
                        }
                        // Passes the size measured just above. UploadBinaryFile returns "" if the
                        // file changes size during the send, and null if originalFilePath
                        // disappears.
                        stringBuffer = UploadBinaryFile(this.filePath, resumebinaryuploadUrl, offset, currentFileSize);
                        if (ShowAllLog)
                        {
                            logger.debugLog("INFO", "Upload File resumebinaryupload responseXML - " + stringBuffer);
                        }
                    }
                    catch (System.Net.WebException wex)
                    {
                        this.SURL1.inwebRelayURL_lastConnFail = true;
                        if (wex.Status == System.Net.WebExceptionStatus.ProtocolError && wex.Response != null && ((HttpWebResponse)wex.Response).StatusCode == System.Net.HttpStatusCode.Forbidden)
                        {
                            CallApiStatus2OP();
                        }
                    }
                    if (ShowAllLog)
                    {
                        logger.debugLog("INFO", "Upload File send data End - " + this.fileName); ;
                    }
                    // A null reply means the source file vanished during the send. It is reported
                    // as 999, and the transaction is kept.
                    if (stringBuffer == null)
                    {
                        wc = null;
                        if (ShowAllLog)
                        {
                            logger.debugLog("INFO", "Upload File fail no responseXML !! - " + this.fileName); ;
                        }
                        return "<status>999</status>";
                    }
                    if (stringBuffer.Trim() == "")
                    {
                        wc = null;
                        if (ShowAllLog)
                        {
                            logger.debugLog("INFO", "Upload File fail no response !! - " + this.fileName); ;
                        }
                        return "<status>999</status>";
                    }
                    // A non-zero status fails the upload. Only status 220 also forgets the saved
                    // transaction; other errors leave it for a later resume.
                    if (stringBuffer.IndexOf("<status>0</status>") == -1)
                    {
                        if (stringBuffer.IndexOf("<status>220</status>") != -1)
                        {
                            this.setTransID(this.originalFilePath, this.hashValue, "");
                        }
                        logger.debugLog("ERROR", "resumebinaryupload error:" + stringBuffer);
                        wc = null;
                        if (ShowAllLog)
                        {
                            logger.debugLog("INFO", "Upload File fail status not 0 !! - " + this.fileName); ;
                        }
                        return "<status>999</status>";
                    }

                }

                logger.debugLog("INFO", "resume ok");

                String strfileServerCurrentAdd = "";
                // Only updates of an existing file send lsg with the checksum from init, which may
                // be empty if init returned none.
                if (this.fileID != "" && this.fileID != "system.new")
                {
                    strfileServerCurrentAdd = "&lsg=" + fileServerCurrentChecksumValue;
                }

                // WebClient keeps headers between calls, so they are cleared and rebuilt. This
                // gives the finish request a fresh rand value and, for another user, a new signed
                // Authorization with a new timestamp.
                wc.Headers.Clear();
                if (inUserId != userID && !string.IsNullOrEmpty(inUserId))
                {
                    strLostFileAdd = "&igw=1";
                    string strRealAuthorize = makeAuthorizeString();

                    wc.Headers.Add("Authorization", strRealAuthorize);
                }
                else
                {
                    strLostFileAdd = "";
                }
                strHeaderCookie = "Cookie=OMNISTORE_VER=1_0;";
                strHeaderCookie = inlastCommand.AddLastCommandToHeader(strHeaderCookie);
                strHeaderCookie = strHeaderCookie + ";c=0;v=" + versionString + ";BRIVETIX_MANU=" + stringManufacturer + ";BRIVETIX_PROD=" + stringProductName + ";OS_VER=" + Convert.ToString(Environment.OSVersion.Version.Major) + @" " + Convert.ToString(Environment.OSVersion.Version.Minor) + ";sid=" + sid;
                strHeaderCookie = strHeaderCookie + ";rand=" + System.DateTime.Now.Ticks;  //For the Proxy, must always request different thing.
                wc.Headers.Add("Cookie", strHeaderCookie);
                wc.Headers.Add("x-asc-sid", sid);
                wc.Headers.Add("x-asc-os-version", Convert.ToString(Environment.OSVersion.Version.Major) + @"." + Convert.ToString(Environment.OSVersion.Version.Minor));
                wc.Headers.Add("x-asc-sid-version", versionString);
                wc.Headers.Add("x-asc-device-name", this.GetMachineName());
                wc.Headers.Add("x-asc-device-maker", stringManufacturer);
                wc.Headers.Add("x-asc-device-model", stringProductName);

                try
                {

                    String resumebinaryuploadUrl = "";
                    // efu=1 is sent only when a SHA-512 hash was computed, that is, when FIPS did
                    // not block hashing.
                    if (!isFips)
                    {
                        resumebinaryuploadUrl = this.SURL1.webRelayURL + "/webrelay/finishbinaryupload/?efu=1&tk=" + this.tokenString + "&tx=" + transID + strfileServerCurrentAdd + strLostFileAdd;
                    }
                    else
                    {
                        resumebinaryuploadUrl = this.SURL1.webRelayURL + "/webrelay/finishbinaryupload/?tk=" + this.tokenString + "&tx=" + transID + strfileServerCurrentAdd + strLostFileAdd;
                    }
                    if (ShowAllLog)
                    {
                        logger.debugLog("INFO", "Upload File finishbinaryuploadUrl - " + HideToken(resumebinaryuploadUrl));
                    }
                    this.AddProxy(ref wc);
                    stringBuffer = wc.DownloadString(resumebinaryuploadUrl);
                    if (ShowAllLog)
                    {
                        logger.debugLog("INFO", "Upload File finishbinaryupload responseXML - " + stringBuffer);
                    }
                }
                catch (System.Net.WebException wex)
                {
                    // The init or resume reply held until now is no answer to the finish.
                    stringBuffer = "";
                    this.SURL1.inwebRelayURL_lastConnFail = true;
                    if (wex.Status == System.Net.WebExceptionStatus.ProtocolError && wex.Response != null && ((HttpWebResponse)wex.Response).StatusCode == System.Net.HttpStatusCode.Forbidden)
                    {
                        CallApiStatus2OP();
                    }
                }

                // Only a confirmed finish removes the saved transaction; any other reply leaves it
                // for the next attempt.
                if (stringBuffer.IndexOf("<status>0</status>") != -1)
                {
                    logger.debugLog("INFO", "finish ok");
                    setTransID(this.originalFilePath, this.hashValue, "");
                }
                if (stringBuffer.IndexOf("<status>0</status>") == -1)
                {
                    logger.debugLog("ERROR", "finish error:" + stringBuffer);
                }


                wc = null;
                if (ShowAllLog)
                {
                    logger.debugLog("INFO", "Upload File End !! - " + this.fileName);
                }
                return stringBuffer;
            }
            catch (Exception error)
            {
                logger.debugLog("ERROR", "UploadAFile Error!" + error.Message + "\n" + error.StackTrace);
                wc = null;
                return "<status>999</status>";
            }

        }

        /// <summary>
        /// Accepts anything double.TryParse reads with NumberStyles.Any and the invariant culture.
        /// For example, "-5" and "1,000" pass and "abc" fails; a null input becomes "" through
        /// Convert.ToString and fails.
        /// </summary>
        internal static bool IsNumeric(object Expression)
        {
            double num; bool isNum; isNum = double.TryParse(Convert.ToString(Expression), System.Globalization.NumberStyles.Any, System.Globalization.NumberFormatInfo.InvariantInfo, out num); return isNum;
        }
        /// <summary>
        /// Asks the info relay, through a propfind XML post, for the ID of the file named
        /// currentFileName in currentFolderID. It returns the ID, "" when the file is absent or on
        /// any refusal, or "NETWORK_ERROR" when postData reports status 999.
        /// </summary>
        public String getCurrentFileID(String currentFolderID, string currentFileName)
        {
            // The range check reads the parentFolderID field, while the request uses the
            // currentFolderID argument; uploadAFile passes the field, so both are the same on that
            // path. A value of -21 or lower, or a non-number, stops the lookup with "".
            if (IsNumeric(parentFolderID))
            {
                if (Convert.ToInt64(parentFolderID) < -20)
                {
                    logger.debugLog("ERROR", "getCurrentFolderID: propfind parent folder id number over range:" + parentFolderID);
                    return "";
                }
            }
            else
            {
                logger.debugLog("ERROR", "getCurrentFolderID: propfind parent folder id not Numeric:" + parentFolderID);
                return "";
            }

            string xmlBody = "";
            string stringBuffer = "";
            string currentFileID = "";
            string sg = "";

            if (tokenString == "")
            {
                return "";
            }
            // sg has just been set to "", so the scrip element always carries "system.new".
            if (sg == "")
            {
                sg = "system.new";
            }

            XmlDocument xmldoc = new XmlDocument(); xmldoc.XmlResolver = null;
            // For one's own storage, the request carries userID and is sent unsigned. For another
            // user's storage, it carries inUserId and isshared, and postData adds the signed
            // Authorization header.
            if (String.IsNullOrEmpty(inUserId) || inUserId == userID)
            {
                xmlBody = "<propfind><token>" + this.tokenString + "</token><scrip>" + sg + "</scrip><userid>" + userID + "</userid><parent>" + currentFolderID + "</parent><find>" + SimpleBase64.Encode(currentFileName) + "</find><type>system.file</type></propfind>";

                stringBuffer = postData(SURL1.infoRelayURL + "/find/propfind/", xmlBody);
            }
            else
            {
                xmlBody = "<propfind><token>" + this.tokenString + "</token><scrip>" + sg + "</scrip><userid>" + inUserId + "</userid><parent>" + currentFolderID + "</parent><find>" + SimpleBase64.Encode(currentFileName) + "</find><type>system.file</type><isshared>1</isshared></propfind>";

                stringBuffer = postData(SURL1.infoRelayURL + "/find/propfind/", xmlBody, true);
            }


            // The status tests look for exact tags, so "<status>2</status>" does not match a reply
            // holding "<status>20</status>". Statuses 2, 20 and 22 all empty the token and end the
            // session.
            if (stringBuffer.IndexOf("<status>2</status>") != -1)
            {
                CallApiStatus2OP();

                tokenString = "";
                xmldoc = null;
                return "";
            }
            if (stringBuffer.IndexOf("<status>20</status>") != -1)
            {
                tokenString = "";
                xmldoc = null;
                logger.debugLog("ERROR", "webupload propfind: status 20");
                CallApiStatusNeedResetPwd("20");
                return "";
            }
            if (stringBuffer.IndexOf("<status>22</status>") != -1)
            {
                tokenString = "";
                xmldoc = null;
                logger.debugLog("ERROR", "webupload propfind: status 22");
                CallApiStatusNeedResetPwd("22");
                return "";
            }

            // postData returns "<status>999</status>" for every transport or other failure, so
            // this string marks a network problem rather than a missing file.
            if (stringBuffer.IndexOf("<status>999</status>") != -1)
            {
                xmldoc = null;
                return "NETWORK_ERROR";
            }

            if (stringBuffer.IndexOf("<status>0</status>") == -1)
            {
                xmldoc = null;
                return "";
            }
            else
            {
                try
                {
                    if (string.IsNullOrEmpty(stringBuffer))
                    {
                        logger.debugLog("ERROR", "getCurrentFileID propfind return null");
                        return "";
                    }
                    xmldoc.LoadXml(stringBuffer);

                    XmlNodeList xmlnode = xmldoc.SelectNodes("propfind");
                    // The server's not-found marker is compared as the literal "system.notfund".
                    // Any other type is taken as found, and its id text is returned.
                    if ((xmlnode.Item(0).SelectNodes("type").Item(0).InnerText) != "system.notfund")
                    {
                        currentFileID = (xmlnode.Item(0).SelectNodes("id").Item(0).InnerText);
                    }
                    else
                    {
                        currentFileID = "";
                    }
                    return currentFileID;
                }
                catch
                {
                    logger.debugLog("ERROR", "getCurrentFileID: Invalid XML.");
                    return "";
                }

            }
        }
        /// <summary>
        /// Writes the Indexing flag to the general upload key and then to either the backup key or,
        /// for files under mainSyncFolderPath, the sync-folder key. The comparison is
        /// case-insensitive, and files that match neither get only the general key.
        /// </summary>
        private void updateIndexingStatus(string status)
        {
            this.updateOnProcessingFileValue("OnProcessingUploadFile", "Indexing", status);

            string displayName = fileName;
            if (fileName.Length > 30)
            {
                displayName = fileName.Substring(0, 30) + "...";
            }
            if (isBackup)
            {
                this.updateOnProcessingFileValue("OnProcessingBackupFile", "Indexing", status);
            }
            else
            {
                if (originalFilePath.ToLower().StartsWith(this.mainSyncFolderPath.ToLower()))
                {
                    this.updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "Indexing", status);
                }
            }
        }
        /// <summary>
        /// Reads HCLA each time it is called, so a change takes effect mid-upload. Only the exact
        /// string "1" gives true, and a missing key or value gives false.
        /// </summary>
        public bool HomeCloud_isLocalAccess()
        {
            Boolean result = false;
            try
            {
                String islocalaccess = (String)(Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore")).GetValue("HCLA"));
                if (islocalaccess == "1")
                {
                    result = true;
                }
                else
                {
                    result = false;
                }
            }
            catch
            {
                result = false;
            }
            return result;
        }
        public string postData(string rUrl, string dataStr)
        {
            return postData(rUrl, dataStr, false);
        }
        /// <summary>
        /// Sends dataStr as a UTF-8 POST body, or makes a GET when it is empty, and returns the
        /// reply text. Along the way it applies the registry proxy and upload speed limit, adds the
        /// common headers, and records timing in inlastCommand. Any failure returns
        /// "&lt;status&gt;999&lt;/status&gt;", and a 403 also calls CallApiStatus2OP.
        /// </summary>
        public string postData(string rUrl, string dataStr, Boolean isgroupaware)
        {
            string stringBuffer = "";

            try
            {
                WebRequest webrequest = WebRequest.Create(rUrl);
                if (dataStr.Length > 0)
                {
                    webrequest.Method = "POST";
                }
                else
                {
                    webrequest.Method = "GET";
                }

                Microsoft.Win32.RegistryKey regkey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"));

                // Every call except browse, getallchangeseq and propfind writes the current local
                // time to SystemTrayStatus, as year/month/day hour:minute:second with no zero
                // padding.
                if (!(rUrl.IndexOf("/browse") >= 0) &&
                    !(rUrl.IndexOf("/getallchangeseq") >= 0) &&
                    !(rUrl.IndexOf("/propfind") >= 0))
                {
                    regkey.SetValue("SystemTrayStatus", System.DateTime.Now.Year + "/" + System.DateTime.Now.Month + "/" + System.DateTime.Now.Day + " " + System.DateTime.Now.Hour + ":" + System.DateTime.Now.Minute + ":" + System.DateTime.Now.Second);
                }
                int uploadSpeedInKbps = 0;
                string useProxy = "";
                string proxyUID = "";
                string proxyPassword = "";
                string proxyUrl = "";
                string proxyPort = "";
                string proxyDomain = "";
                // A non-numeric speed throws before the proxy values are read, so the method then
                // runs with no speed limit and no proxy.
                try
                {
                    uploadSpeedInKbps = Convert.ToInt32((String)regkey.GetValue("UploadSpeedInKbps"));
                    useProxy = (String)regkey.GetValue("UseProxy");
                    proxyUID = (String)regkey.GetValue("ProxyUID");
                    proxyPassword = (String)regkey.GetValue("ProxyPassword");
                    proxyUrl = (String)regkey.GetValue("ProxyUrl");
                    proxyPort = (String)regkey.GetValue("ProxyPort");
                }
                catch
                {
                    uploadSpeedInKbps = 0;
                    useProxy = "N";
                    proxyUID = "";
                    proxyPassword = "";
                    proxyUrl = "";
                    proxyPort = "";
                    logger.debugLog("Error", "postData: Read proxy setting failed.");
                }
                // A DebugShowAll of "1" turns verbose logging on for this instance. Any other
                // value leaves ShowAllLog as it was, so it stays on once set.
                try
                {
                    if ((String)regkey.GetValue("DebugShowAll") == "1")
                    {
                        ShowAllLog = true;
                    }
                }
                catch
                {
                    ShowAllLog = false;
                }
                regkey.Close();
                regkey = null;
                if (useProxy == "Y")
                {
                    ServicePointManager.Expect100Continue = false;
                    WebProxy proxy = new WebProxy("http://" + proxyUrl + ":" + proxyPort + "/");
                    if (!String.IsNullOrEmpty(proxyUID))
                    {
                        NetworkCredential nc = new NetworkCredential(proxyUID, proxyPassword);
                        if (proxyDomain.Length > 0)
                        {
                            nc.Domain = proxyDomain;
                        }
                        proxy.Credentials = nc;

                    }
                    webrequest.Proxy = proxy;
                }
                else if (useProxy == "A")
                {
                    webrequest.Proxy = WebRequest.DefaultWebProxy;
                }
                else
                {
                    webrequest.Proxy = null;
                }

                string strHeaderCookie = "Cookie=OMNISTORE_VER=1_0;";
                strHeaderCookie = inlastCommand.AddLastCommandToHeader(strHeaderCookie);
                strHeaderCookie = strHeaderCookie + ";c=0;v=" + versionString + ";BRIVETIX_MANU=" + stringManufacturer + ";BRIVETIX_PROD=" + stringProductName + ";OS_VER=" + Convert.ToString(Environment.OSVersion.Version.Major) + @" " + Convert.ToString(Environment.OSVersion.Version.Minor) + ";sid=" + sid;
                strHeaderCookie = strHeaderCookie + ";rand=" + System.DateTime.Now.Ticks;  //For the Proxy, must always request different thing.
                webrequest.Headers.Add("Cookie", strHeaderCookie);

                webrequest.Headers.Add("x-asc-sid", sid);
                webrequest.Headers.Add("x-asc-os-version", Convert.ToString(Environment.OSVersion.Version.Major) + @"." + Convert.ToString(Environment.OSVersion.Version.Minor));
                webrequest.Headers.Add("x-asc-sid-version", versionString);
                webrequest.Headers.Add("x-asc-device-name", this.GetMachineName());
                webrequest.Headers.Add("x-asc-device-maker", stringManufacturer);
                webrequest.Headers.Add("x-asc-device-model", stringProductName);

                if (UseGZIP)
                {
                    webrequest.Headers.Add("X-Omni-Resp-Encoding", "gzip");
                }
                // Group-aware calls, the shared-storage propfind among them, get a freshly signed
                // Authorization header each time.
                if (isgroupaware)
                {
                    string strRealAuthorize = makeAuthorizeString();
                    webrequest.Headers.Add("Authorization", strRealAuthorize);
                }

                UTF8Encoding encoding = new UTF8Encoding();
                byte[] data = encoding.GetBytes(dataStr);
                // A GET has no body to send, so it gets no length and no request stream.
                if (data.Length > 0)
                {
                    webrequest.ContentLength = data.Length;
                }

                DateTime n1 = DateTime.Now;
                // A GET gets Stream.Null, so the write and throttle code below runs unchanged and
                // writes nothing.
                Stream requestStream = data.Length > 0 ? webrequest.GetRequestStream() : Stream.Null;
                // The limit applies only between 1 and 1999 and not for local access. The body
                // goes out in 1024-byte slices with a pause of 1000/limit milliseconds after each.
                // At 100, the pause is 10 ms per slice; at 1001 or more, integer division gives a
                // zero pause.
                if (uploadSpeedInKbps > 0 && uploadSpeedInKbps < 2000 && !HomeCloud_isLocalAccess())
                {
                    if (this.ShowAllLog)
                    {
                        logger.debugLog("INFO", "speedUpload limit:" + uploadSpeedInKbps.ToString());
                    }
                    int upls = uploadSpeedInKbps;
                    for (int i = 0; i < data.Length; i = i + 1024)
                    {
                        if (data.Length - i < 1024)
                        {
                            requestStream.Write(data, i, data.Length - i);
                        }
                        else
                        {
                            requestStream.Write(data, i, 1024);
                        }

                        System.Threading.Thread.Sleep(1000 / upls);
                    }

                }
                else
                {
                    if (this.ShowAllLog)
                    {
                        logger.debugLog("INFO", "speedUpload no limit!");
                    }
                    requestStream.Write(data, 0, data.Length);
                }
                requestStream.Close();
                HttpWebResponse webresponse = (HttpWebResponse)webrequest.GetResponse();
                string strReadBuffer = "";
                StringBuilder sbReadBuffer = new StringBuilder("");
                // A gzip reply is decompressed as UTF-8. If decompression throws or gives nothing,
                // stringBuffer stays "", and the caller sees an empty reply rather than 999.
                if (webresponse.ContentEncoding == "gzip")
                {
                    StringBuilder outputBuilder = new StringBuilder();
                    try
                    {
                        GZipStream gZipStream = new GZipStream(webresponse.GetResponseStream(), CompressionMode.Decompress);
                        byte[] bytOutput = new byte[256];

                        using (StreamReader readStream = new StreamReader(gZipStream, encoding))
                        {
                            strReadBuffer = readStream.ReadToEnd();
                        }
                    }
                    catch
                    {

                    }
                    if (!String.IsNullOrEmpty(strReadBuffer))
                    {
                        stringBuffer = strReadBuffer;
                    }


                }
                else
                {
                    using (StreamReader responseReader = new StreamReader(webresponse.GetResponseStream(), encoding))
                    {
                        stringBuffer = responseReader.ReadToEnd();
                    }
                }
                webresponse.Close();

                DateTime n2 = DateTime.Now;
                // m1 is whole seconds since 1970 at the end of the call, m2 the elapsed
                // milliseconds since just before the request stream was opened, and dl the
                // character count of request plus reply. The next request's cookie carries these
                // through AddLastCommandToHeader.
                long m1 = System.Convert.ToInt64((n2 - unix_start_time).TotalSeconds);
                long m2 = (long)(n2 - n1).TotalMilliseconds;
                String ur = rUrl;
                long dl = dataStr.Length + stringBuffer.Length;

                inlastCommand.setLastCommandData(ur, m1, m2, dl);

                try
                {
                    // LCTWS is emptied after a successful exchange and set to "1" after a
                    // WebException. Errors writing it are ignored.
                    Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\ECAREME\\OmniStore\\YoStore"), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue("LCTWS", "");
                }
                catch { }

                return stringBuffer;
            }
            catch (System.Net.WebException wex)
            {
                this.SURL1.inwebRelayURL_lastConnFail = true;
                try
                {
                    Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\ECAREME\\OmniStore\\YoStore"), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue("LCTWS", "1");
                }
                catch
                {
                }
                logger.debugLog("ERROR", "postData WebException error, url = " + rUrl + ", error message = " + wex.Message + ", stack trace = " + wex.StackTrace);
                try
                {
                    // The 403 check has its own try block, so a failure inside CallApiStatus2OP
                    // cannot replace the 999 result.
                    if (wex.Status == System.Net.WebExceptionStatus.ProtocolError && wex.Response != null && ((HttpWebResponse)wex.Response).StatusCode == System.Net.HttpStatusCode.Forbidden)
                    {
                        CallApiStatus2OP();
                    }
                }
                catch
                {
                }
                return "<status>999</status>";
            }
            catch (System.Exception error)
            {
                logger.debugLog("ERROR", "postData Exception error, url = " + rUrl + ", error message = " + error.Message + ", stack trace = " + error.StackTrace);
                return "<status>999</status>";
            }
        }
        /// <summary>
        /// Reads the current length on each call, so repeated calls during an upload see the file
        /// grow or shrink. A missing file throws.
        /// </summary>
        private long getFileSize(string path)
        {
            FileInfo fi = new FileInfo(path);
            return fi.Length;
        }
        /// <summary>
        /// Writes one value under the per-user File\&lt;key&gt; progress key, creating the key if
        /// needed. If the key cannot be opened, Reg_GetCurrentUser returns null and the SetValue
        /// call throws to the caller.
        /// </summary>
        private void updateOnProcessingFileValue(string key, string name, string value)
        {
            Microsoft.Win32.RegistryKey regkey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\File\\" + key));

            if (value == "")
            {
                regkey.SetValue(name, "");
            }
            else
            {
                regkey.SetValue(name, value);
            }
            regkey.Close();
            regkey = null;
        }
        /// <summary>
        /// Records progress for one BigPacker message: the value name is the file path and the
        /// value is the bytes written so far, under BigPacker\Outbox\&lt;message ID&gt; in the
        /// ECAREME tree.
        /// </summary>
        private void updateOnProcessingBigPackerValue(string key, string name, string value)
        {

            Microsoft.Win32.RegistryKey regkey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\ECAREME\\OmniStore\\YoStore\\" + userID + "\\BigPacker\\Outbox\\" + key));
            if (value == "")
            {
                regkey.SetValue(name, "");
            }
            else
            {
                regkey.SetValue(name, value);
            }
            regkey.Close();
            regkey = null;
        }

        /// <summary>
        /// Transactions are stored under UploadTransaction\&lt;path with \ and / replaced by _, cut to
        /// 100 chars&gt;&lt;hash&gt;. Truncation means two long paths sharing the first 100
        /// characters differ only by the hash. Returns "" when nothing is stored.
        /// </summary>
        private string getTransID(string filePath, String hashValue)
        {
            string transactionID = "";
            // For example, "C:\Data\a.txt" with hash "ab12" is looked up as the subkey
            // "C:_Data_a.txtab12".
            filePath = filePath.Replace(@"\", "_").Replace("/", "_");
            if (filePath.Length > 100)
            {
                filePath = filePath.Substring(0, 100);
            }
            Microsoft.Win32.RegistryKey root = null;
            Microsoft.Win32.RegistryKey myKey = null;

            // Opened read-only; a missing transaction folder or entry simply gives "".
            root = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(GetRealProductCurrentUserRegPath("Software\\ECAREME\\OmniStore\\YoStore\\") + userID + "\\UploadTransaction\\");

            if (root == null)
            {
                return "";
            }

            myKey = root.OpenSubKey(filePath + hashValue);
            if (myKey == null)
            {
                return "";
            }

            transactionID = (String)myKey.GetValue("TransID");

            if (transactionID == null)
            {
                return "";
            }

            root.Close();
            myKey.Close();
            root = null;
            myKey = null;

            return transactionID;


        }
        /// <summary>
        /// Saves or removes the resume record for a path and hash, using the same key name as
        /// getTransID. An empty transactionID deletes the entry. Any registry error, including
        /// deleting an entry that does not exist, is swallowed.
        /// </summary>
        private void setTransID(string filePath, String hashValue, string transactionID)
        {
            try
            {
                filePath = filePath.Replace(@"\", "_").Replace("/", "_");
                if (filePath.Length > 100)
                {
                    filePath = filePath.Substring(0, 100);
                }
                Microsoft.Win32.RegistryKey myKey = null;

                if (transactionID == "")
                {
                    Microsoft.Win32.RegistryKey rk = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\ECAREME\\OmniStore\\YoStore\\" + userID + "\\UploadTransaction"));
                    rk.DeleteSubKeyTree(filePath + hashValue);
                }
                else
                {
                    Microsoft.Win32.RegistryKey root = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\ECAREME\\OmniStore\\YoStore\\" + userID + "\\UploadTransaction\\"));
                    myKey = root.CreateSubKey(filePath + hashValue, Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree);
                    myKey.SetValue("TransID", transactionID);
                    // Time is written only when the entry is first created. It keeps the original
                    // start of the transaction across later saves, and DateTime is stored as its
                    // string form, so the string cast reads it back.
                    if ((String)(myKey.GetValue("Time")) == null)
                    {
                        myKey.SetValue("Time", DateTime.Now);
                    }
                    myKey.Close();
                    root.Close();
                    myKey = null;
                }
            }
            catch
            {
            }
        }
        /// <summary>
        /// Writes one value under the per-user Stat key; UploadBinaryFile uses it for the UploadBps
        /// bucket.
        /// </summary>
        private void setBandWidth(string key, string value)
        {
            Microsoft.Win32.RegistryKey regkey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\Stat"));

            regkey.SetValue(key, value);
            regkey.Close();
        }
        /// <summary>
        /// Streams uploadfile from offset to its end as a raw POST body and returns the server's
        /// reply. An abort returns "": on stop request, write failure, size change or web error.
        /// null means originalFilePath disappeared at a 100 KB checkpoint. It reports progress to
        /// the registry as it goes and throttles to the registry speed limit.
        /// </summary>
        public string UploadBinaryFile(string uploadfile, string url, long offset, long fileSize)
        {
            FileStream fs = null;
            Stream postStream = null;
            try
            {
                System.IO.StreamReader responseReader = null;
                Uri uri = new Uri(url);
                HttpWebRequest webrequest = (HttpWebRequest)WebRequest.Create(uri);
                if (inUserId != userID && !string.IsNullOrEmpty(inUserId))
                {
                    String strRealAuthorize = makeAuthorizeString();
                    webrequest.Headers.Add("Authorization", strRealAuthorize);
                }

                string strHeaderCookie = "Cookie=OMNISTORE_VER=1_0;";
                strHeaderCookie = inlastCommand.AddLastCommandToHeader(strHeaderCookie);
                strHeaderCookie = strHeaderCookie + ";c=0;v=" + versionString + ";BRIVETIX_MANU=" + stringManufacturer + ";BRIVETIX_PROD=" + stringProductName + ";OS_VER=" + Convert.ToString(Environment.OSVersion.Version.Major) + @" " + Convert.ToString(Environment.OSVersion.Version.Minor) + ";sid=" + sid + ";rand=" + DateTime.Now.Ticks;  //For the Proxy, must always request different thing.
                webrequest.Headers.Add("Cookie", strHeaderCookie);
                webrequest.Headers.Add("x-asc-sid", sid);
                webrequest.Headers.Add("x-asc-os-version", Convert.ToString(Environment.OSVersion.Version.Major) + @"." + Convert.ToString(Environment.OSVersion.Version.Minor));
                webrequest.Headers.Add("x-asc-sid-version", versionString);
                webrequest.Headers.Add("x-asc-device-name", this.GetMachineName());
                webrequest.Headers.Add("x-asc-device-maker", stringManufacturer);
                webrequest.Headers.Add("x-asc-device-model", stringProductName);

                webrequest.Method = "POST";
                webrequest.Timeout = -1;
                // The proxy is chosen after the headers; AddProxy reads the same registry key
                // again on its own.
                this.AddProxy(ref webrequest);
                int uploadSpeedInKbps = 0;
                Microsoft.Win32.RegistryKey regkey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"));
                try
                {
                    uploadSpeedInKbps = Convert.ToInt32((String)regkey.GetValue("UploadSpeedInKbps"));
                }
                catch
                {
                }


                fs = new FileStream(uploadfile, System.IO.FileMode.Open, System.IO.FileAccess.Read);
                // Write the file data directly to the Stream, rather than serializing it to a string.

                long fileLen = fs.Length;
                // Only the remaining bytes are declared: a 1000-byte file resumed at offset 400
                // sends a 600-byte body. Because the declared length must equal what is written,
                // the size check after the loop compares the bytes written with the size the
                // caller measured.
                webrequest.ContentLength = fileLen - offset;
                // With buffering off, each write goes straight to the network instead of being
                // held in memory, which needs ContentLength set before GetRequestStream.
                webrequest.AllowWriteStreamBuffering = false;
                postStream = webrequest.GetRequestStream();

                byte[] buffer = new byte[(int)Math.Min(4096L, fs.Length)];
                int bytesRead = 0;
                int progressPercent = 0;
                // written counts absolute file positions, starting at the offset, so progress and
                // the final size check cover the whole file and not just this body.
                long written = offset;
                long progressStart = written;
                fs.Position = offset;
                int IOTimes = 0;
                DateTime ts = DateTime.Now;
                DateTime ns = DateTime.Now;
                DateTime usj = DateTime.Now;


                if (this.ShowAllLog)
                {
                    if (uploadSpeedInKbps > 0 && uploadSpeedInKbps < 2000 && !HomeCloud_isLocalAccess())
                    {
                        logger.debugLog("INFO", "speedUpload limit:" + uploadSpeedInKbps.ToString());
                    }
                    else
                    {
                        logger.debugLog("INFO", "speedUpload no limit!");
                    }
                }
                while ((bytesRead = fs.Read(buffer, 0, buffer.Length)) != 0)
                {
                    try
                    {
                        // Write the file data directly to the Stream, rather than serializing it to a string.

                        written = written + bytesRead;
                        // About every 100 KB, the loop checks that the source file still exists
                        // and re-reads the speed limit, so a limit changed in the registry applies
                        // mid-upload; a bad value turns the limit off.
                        if ((written - progressStart) > 1024 * 100)
                        {
                            progressStart = written;
                            if (File.Exists(this.originalFilePath) == false)
                            {
                                fs.Close();
                                fs.Dispose();
                                fs = null;
                                return null;
                            }
                            else
                            {
                                try
                                {
                                    uploadSpeedInKbps = Convert.ToInt32((String)regkey.GetValue("UploadSpeedInKbps"));
                                }
                                catch
                                {
                                    uploadSpeedInKbps = 0;
                                }

                            }
                        }

                        // Each chunk waits 4096/limit milliseconds: at 512 that is 8 ms per 4 KB
                        // read, and at 1999 it is 2 ms.
                        if (uploadSpeedInKbps > 0 && uploadSpeedInKbps < 2000 && !HomeCloud_isLocalAccess())
                        {
                            System.Threading.Thread.Sleep(4096 / uploadSpeedInKbps);
                        }

                        try
                        {
                            postStream.Write(buffer, 0, bytesRead);
                            IOTimes = IOTimes + bytesRead;
                            // After about 20 chunks (81920 bytes with full 4 KB reads), a
                            // bandwidth estimate is stored, and the stop flags and source file are
                            // checked.
                            if (IOTimes >= bytesRead * 20)
                            {
                                usj = DateTime.Now;
                                float dtimeMS = (float)((usj - ns).TotalMilliseconds);
                                // The numerator is integer math, 4096*20*8/1024 = 640, divided by
                                // seconds. 500 ms gives 1280, stored as 1024; 2000 ms gives 320,
                                // stored as 512; 5000 ms gives 128, stored as 256. Only these
                                // three buckets are ever written.
                                float bpsfloat = (float)(bytesRead * 20 * 8 / 1024 / (dtimeMS / (float)1000));
                                if (bpsfloat > 1024)
                                {
                                    bpsfloat = 1024;
                                }
                                else if (bpsfloat < 256)
                                {
                                    bpsfloat = 256;
                                }
                                else
                                {
                                    bpsfloat = 512;
                                }

                                setBandWidth("UploadBps", Convert.ToString((long)bpsfloat) + "|" + System.DateTime.Now.Ticks);
                                ns = DateTime.Now;
                                IOTimes = 0;
                                // A stop request, such as backup being switched off or the
                                // schedule window ending, closes both streams and returns "". The
                                // saved transaction is left so the upload can resume.
                                if (this.isStopOpNow(this.isBackup))
                                {
                                    if (postStream != null)
                                    {
                                        postStream.Close();
                                        postStream.Dispose();
                                        postStream = null;
                                    }
                                    if (fs != null)
                                    {
                                        fs.Close();
                                        fs.Dispose();
                                        fs = null;
                                    }
                                    return "";
                                }
                                if (File.Exists(this.originalFilePath) == false)
                                {
                                    if (postStream != null)
                                    {
                                        postStream.Close();
                                        postStream.Dispose();
                                        postStream = null;
                                    }
                                    if (fs != null)
                                    {
                                        fs.Close();
                                        fs.Dispose();
                                        fs = null;
                                    }
                                    return "";
                                }
                            }
                        }
                        catch
                        {
                            if (postStream != null)
                            {
                                postStream.Close();
                                postStream.Dispose();
                                postStream = null;
                            }
                            if (fs != null)
                            {
                                fs.Close();
                                fs.Dispose();
                                fs = null;
                            }
                            return "";
                        }

                        // The percentage is of the whole file, offset included, so a resumed
                        // upload starts above 0%.
                        progressPercent = System.Convert.ToInt32(written * 100 / fs.Length);
                        regkey.SetValue("SystemTrayStatus", System.DateTime.Now.Year + "/" + System.DateTime.Now.Month + "/" + System.DateTime.Now.Day + " " + System.DateTime.Now.Hour + ":" + System.DateTime.Now.Minute + ":" + System.DateTime.Now.Second);

                        updateOnProcessingFileValue("OnProcessingUploadFile", "ProcessedSize", written.ToString());
                        updateOnProcessingFileValue("OnProcessingUploadFile", "FilePath", this.originalFilePath);
                        updateOnProcessingFileValue("OnProcessingUploadFile", "FileSize", getFileSize(this.originalFilePath).ToString());

                        string displayName = fileName;
                        if (fileName.Length > 30)
                        {
                            displayName = fileName.Substring(0, 30) + "...";
                        }
                        this.setToolTip(displayName + " " + Convert.ToString(progressPercent) + "%");

                        if (this.isBackup)
                        {
                            this.updateOnProcessingFileValue("OnProcessingBackupFile", "ProcessedSize", written.ToString());
                            this.updateOnProcessingFileValue("OnProcessingBackupFile", "FilePath", this.originalFilePath);
                            this.updateOnProcessingFileValue("OnProcessingBackupFile", "FileSize", getFileSize(this.originalFilePath).ToString());
                        }
                        else
                        {
                            if (this.originalFilePath.ToLower().StartsWith(this.mainSyncFolderPath.ToLower()))
                            {
                                this.updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "ProcessedSize", written.ToString());
                                this.updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "Direction", "UPLOAD");
                                this.updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "FilePath", this.originalFilePath);
                                this.updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "FileSize", getFileSize(this.originalFilePath).ToString());
                            }
                            else
                            {
                                // Only the first special folder displayed as BIGPACKER is checked,
                                // because the loop breaks on it whether or not the path matched. A
                                // match also needs "BigPackerData" somewhere in the path.
                                for (int i = 0; i < this.specialFolderListCount; i++)
                                {
                                    if (specialFolderDisplayList[i] == "BIGPACKER")
                                    {
                                        if (this.originalFilePath.ToLower().StartsWith(this.specialFolderLocalPathList[i].ToLower()) && this.originalFilePath.Contains("BigPackerData"))
                                        {
                                            this.updateOnProcessingBigPackerValue(findBigPackerMessageIDFromPath(this.originalFilePath, this.specialFolderLocalPathList[i]), this.originalFilePath, Convert.ToString(written));
                                        }
                                        break;
                                    }
                                }
                            }
                        }


                    }
                    catch (Exception e1)
                    {
                        logger.debugLog("ERROR", "UploadBinaryFile while Error!" + e1.Message);
                    }



                }

                if (postStream != null)
                {
                    postStream.Close();
                    postStream.Dispose();
                    postStream = null;
                }
                this.setToolTip("");

                // If the file grew or shrank after the caller measured it, the data sent no longer
                // matches the size given at init, and the upload is abandoned with "" before
                // asking for a response.
                if (written != fileSize)
                {
                    if (postStream != null)
                    {
                        postStream.Close();
                        postStream.Dispose();
                        postStream = null;
                    }
                    if (fs != null)
                    {
                        fs.Close();
                        fs.Dispose();
                        fs = null;
                    }
                    return "";
                }
                // The response is fetched only after the request stream has been closed above,
                // which completes the body.
                responseReader = new StreamReader(webrequest.GetResponse().GetResponseStream());
                DateTime r1 = DateTime.Now;
                long m1 = System.Convert.ToInt64((r1 - unix_start_time).TotalSeconds);
                long m2 = (long)(r1 - ts).TotalMilliseconds;
                String ur = url;
                // dl counts only the bytes sent in this call, not the part already on the server.
                long dl = written - offset;
                inlastCommand.setLastCommandData(ur, m1, m2, dl);
                if (postStream != null)
                {
                    postStream.Close();
                    postStream.Dispose();
                    postStream = null;
                }
                if (fs != null)
                {
                    fs.Close();
                    fs.Dispose();
                    fs = null;
                }
                regkey.Close();
                regkey = null;

                try
                {
                    Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\ECAREME\\OmniStore\\YoStore"), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue("LCTWS", "");
                }
                catch { }

                string reply = responseReader.ReadToEnd();
                responseReader.Close();
                return reply;
            }
            catch (System.Net.WebException wex)
            {
                this.SURL1.inwebRelayURL_lastConnFail = true;
                try
                {
                    Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\ECAREME\\OmniStore\\YoStore"), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue("LCTWS", "1");
                }
                catch { }
                logger.debugLog("ERROR", "UploadBinaryFile Error!" + wex.Message);
                if (postStream != null)
                {
                    postStream.Close();
                    postStream.Dispose();
                    postStream = null;
                }
                if (fs != null)
                {
                    fs.Close();
                    fs.Dispose();
                    fs = null;
                }
                return "";
            }
            catch (System.Exception error)
            {
                logger.debugLog("ERROR", "UploadBinaryFile Error!" + error.Message);
                if (postStream != null)
                {
                    postStream.Close();
                    postStream.Dispose();
                    postStream = null;
                }
                if (fs != null)
                {
                    fs.Close();
                    fs.Dispose();
                    fs = null;
                }
                progressValue = 100;
                return "";
            }
        }
        /// <summary>
        /// Returns the per-user AWSEnable string or null; only "0" makes isStopOpNow stop an
        /// upload.
        /// </summary>
        private string getBackupEnable()
        {
            Microsoft.Win32.RegistryKey regkey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\ECAREME\\OmniStore\\YoStore\\" + userID + "\\BackupSetting"));
            String re = (String)regkey.GetValue("AWSEnable");
            regkey.Close();
            return re;
        }
        /// <summary>
        /// Writes the tray tooltip text to Smsg; UploadBinaryFile sets "name NN%" per chunk and ""
        /// when the send ends.
        /// </summary>
        private void setToolTip(string msg)
        {
            Microsoft.Win32.RegistryKey regkey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\ECAREME\\OmniStore\\YoStore"));
            regkey.SetValue("Smsg", msg);
            regkey.Close();

        }
        /// <summary>
        /// Reads BackupEnable from the shared BackupSetting key, without the user ID in its path.
        /// Only "1" counts as enabled, and a missing key also gives false.
        /// </summary>
        private Boolean getRealBackEnable()
        {
            Boolean result = false;

            try
            {
                Microsoft.Win32.RegistryKey regkey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\BackupSetting"));

                String v = (String)(regkey.GetValue("BackupEnable"));
                if (v != null && v == "1")
                {
                    result = true;
                }
                regkey.Close();
            }
            catch
            {
            }

            return result;
        }
        /// <summary>
        /// Reads the per-user DisableSync flag; only "1" disables sync, and read errors count as
        /// enabled.
        /// </summary>
        private Boolean getDisableSync()
        {
            String returnValue = "";

            try
            {
                Microsoft.Win32.RegistryKey regkey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\BackupSetting"));
                returnValue = (String)(regkey.GetValue("DisableSync"));
                regkey.Close();
            }
            catch
            {

            }

            if (returnValue == "1")
            {
                return true;
            }
            else
            {
                return false;
            }
        }
        /// <summary>
        /// Decides whether a running upload must stop. It stops when AWSEnable is "0". For backups
        /// it also stops when backup is off or the schedule window is closed, and for sync files
        /// when sync is disabled. Any exception while checking lets the upload continue.
        /// </summary>
        private Boolean isStopOpNow(Boolean isBackup)
        {
            try
            {
                if (this.getBackupEnable() == "0")
                {
                    return true;
                }

                if (isBackup)
                {
                    if (!this.getRealBackEnable() || this.checkIfNeedDropBackupBecauseofScheduleStopTime())
                    {
                        return true;
                    }
                }
                else
                {
                    if (this.getDisableSync())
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
        /// <summary>
        /// Answers true when a backup running now falls outside its schedule, but only when
        /// DisableBackupAutomation is "1"; otherwise it returns false. Missing values default to
        /// every day, 00:00 to 23:59. Days run 1 (Monday) to 7 (Sunday), and times must be
        /// zero-padded "HH:mm" strings, because they are compared as text.
        /// </summary>
        private Boolean checkIfNeedDropBackupBecauseofScheduleStopTime()
        {

            if (this.getAutomation("DisableBackupAutomation") == "1")
            {
                Microsoft.Win32.RegistryKey regkey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\BackupSetting"));
                String BackupDay;
                String BackupStartTime;
                String BackupStopTime;

                try
                {
                    BackupDay = (String)regkey.GetValue("BackupDay");
                    BackupStartTime = (String)regkey.GetValue("BackupStartTime");
                    BackupStopTime = (String)regkey.GetValue("BackupStopTime");
                }
                catch
                {
                    BackupDay = "1,2,3,4,5,6,7";
                    BackupStartTime = "00:00";
                    BackupStopTime = "23:59";
                }

                regkey.Close();
                regkey = null;

                if (BackupDay == null)
                {
                    BackupDay = "1,2,3,4,5,6,7";
                }
                if (BackupStartTime == null)
                {
                    BackupStartTime = "00:00";
                }
                if (BackupStopTime == null)
                {
                    BackupStopTime = "23:59";
                }

                // DayOfWeek numbers Sunday as 0, so it is moved to 7 to match the stored 1 to 7
                // list. BackupDay.Contains is a substring test on the comma list, which works
                // because each day is a single digit.
                String currentWeekDay = Convert.ToString((int)DateTime.Now.DayOfWeek);
                if (currentWeekDay == "0")
                {
                    currentWeekDay = "7";
                }
                String currentWeekHour = String.Format("{0:00}", DateTime.Now.Hour) + ":" + String.Format("{0:00}", DateTime.Now.Minute);

                // Equal start and stop times mean the whole day is allowed on listed days.
                if (BackupStartTime == BackupStopTime)
                {
                    if (BackupDay.Contains(currentWeekDay) == true)
                    {
                        return false;
                    }
                    else
                    {
                        return true;
                    }
                }
                else if (String.Compare(BackupStopTime, BackupStartTime) >= 0)
                {
                    // A same-day window such as 08:00 to 18:00 keeps running at 12:30 on a listed
                    // day and stops at 19:00 or on an unlisted day.
                    if (BackupDay.Contains(currentWeekDay) == true)
                    {
                        if (String.Compare(currentWeekHour, BackupStartTime) >= 0)
                        {
                            if (String.Compare(currentWeekHour, BackupStopTime) <= 0)
                            {
                                return false;
                            }
                            else
                            {
                                return true;
                            }
                        }
                        else
                        {
                            return true;
                        }
                    }
                    else
                    {
                        return true;
                    }
                }
                else
                {
                    // When stop is earlier than start, the window runs past midnight. After the
                    // start time, today must be listed. Before the stop time, the window began
                    // yesterday, so yesterday must be listed. For 22:00 to 06:00 with only Friday
                    // listed, Saturday at 03:00 is allowed.
                    if (String.Compare(currentWeekHour, BackupStartTime) >= 0)
                    {
                        if (BackupDay.Contains(currentWeekDay) == true)
                        {
                            return false;
                        }
                        else
                        {
                            return true;
                        }
                    }
                    else
                    {
                        if (String.Compare(currentWeekHour, BackupStopTime) <= 0)
                        {
                            // Monday's previous day wraps from 0 to 7, Sunday.
                            int previousWeekDay = Convert.ToInt16(currentWeekDay) - 1;
                            if (previousWeekDay == 0)
                            {
                                previousWeekDay = 7;
                            }

                            if (BackupDay.Contains(Convert.ToString(previousWeekDay)) == true)
                            {
                                return false;
                            }
                            else
                            {
                                return true;
                            }
                        }
                        else
                        {
                            return true;
                        }
                    }
                }
            }
            else
            {
                return false;
            }

        }
        /// <summary>
        /// Same schedule test without the past-midnight case: it allows only a listed day with
        /// start ≤ now ≤ stop. For 22:00 to 06:00, no time passes both tests, so it always answers
        /// true.
        /// </summary>
        private Boolean checkIfNeedDropBackupBecauseofScheduleStopTimeOld()
        {

            if (this.getAutomation("DisableBackupAutomation") == "1")
            {
                Microsoft.Win32.RegistryKey regkey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\BackupSetting"));
                String BackupDay;
                String BackupStartTime;
                String BackupStopTime;

                try
                {
                    BackupDay = (String)regkey.GetValue("BackupDay");
                    BackupStartTime = (String)regkey.GetValue("BackupStartTime");
                    BackupStopTime = (String)regkey.GetValue("BackupStopTime");
                }
                catch
                {
                    BackupDay = "1,2,3,4,5,6,7";
                    BackupStartTime = "00:00";
                    BackupStopTime = "23:59";
                }
                if (BackupDay == null)
                {
                    BackupDay = "1,2,3,4,5,6,7";
                }
                if (BackupStartTime == null)
                {
                    BackupStartTime = "00:00";
                }
                if (BackupStopTime == null)
                {
                    BackupStopTime = "23:59";
                }

                regkey.Close();
                regkey = null;

                String currentWeekDay = Convert.ToString((int)DateTime.Now.DayOfWeek);
                if (currentWeekDay == "0")
                {
                    currentWeekDay = "7";
                }
                String currentWeekHour = String.Format("{0:00}", DateTime.Now.Hour) + ":" + String.Format("{0:00}", DateTime.Now.Minute);

                if (BackupDay.Contains(Convert.ToString(currentWeekDay)) == true)
                {
                    if (String.Compare(currentWeekHour, BackupStartTime) >= 0)
                    {
                        if (String.Compare(currentWeekHour, BackupStopTime) <= 0)
                        {
                            return false;
                        }
                        else
                        {
                            return true;
                        }
                    }
                    else
                    {
                        return true;
                    }
                }
                else
                {
                    return true;
                }
            }
            else
            {
                return false;
            }

        }
        /// <summary>
        /// Returns the named per-user BackupSetting value, or null when it is absent.
        /// </summary>
        private string getAutomation(string type)
        {
            Microsoft.Win32.RegistryKey regkey = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + userID + "\\BackupSetting"));
            String re = (String)regkey.GetValue(type);
            regkey.Close();
            return re;
        }
        /// <summary>
        /// Walks up from path until its parent equals bigPackerPath and returns that last
        /// component, the message ID. For "D:\BP\msg42\BigPackerData\f.bin" under "D:\BP", it
        /// returns "msg42". The match is exact and case-sensitive, and after 100 levels, or once
        /// GetDirectoryName returns null at the root, the result is "".
        /// </summary>
        public string findBigPackerMessageIDFromPath(string path, string bigPackerPath)
        {
            for (int i = 0; i < 100; i++)
            {
                if (System.IO.Path.GetDirectoryName(path) == bigPackerPath)
                {
                    return System.IO.Path.GetFileName(path);
                }

                path = System.IO.Path.GetDirectoryName(path);

            }
            return "";
        }

        /// <summary>
        /// Posts uploadfile as one multipart form, like UploadFileEx1, but without the cookie and
        /// device headers. It uses the caller's CookieContainer, and its file part is named after
        /// the fileName field. The method returns the reply text, or null on any failure or when
        /// originalFilePath vanishes mid-send.
        /// </summary>
        public string UploadFileEx(string uploadfile, string url, string fileFormName, string contenttype, NameValueCollection querystring, CookieContainer cookies)
        {
            try
            {
                if ((fileFormName == null) ||
                    (fileFormName.Length == 0))
                {
                    fileFormName = "file";
                }

                if ((contenttype == null) ||
                    (contenttype.Length == 0))
                {
                    contenttype = "application/octet-stream";
                }
                String fulll = "?";
                if (querystring != null)
                {
                    foreach (string key in querystring.Keys)
                    {
                        fulll = fulll + key + @"=" + querystring.Get(key) + @"&";
                    }
                }
                Uri uri = new Uri(url);
                string boundary = "----------" + DateTime.Now.Ticks.ToString("x");
                HttpWebRequest webrequest = (HttpWebRequest)WebRequest.Create(uri);
                // Cookies come only from the caller's container here; a null container sends none.
                webrequest.CookieContainer = cookies;
                webrequest.ContentType = "multipart/form-data; boundary=" + boundary;
                webrequest.Method = "POST";
                webrequest.Timeout = -1;
                string useProxy = "";
                string proxyUID = "";
                string proxyPassword = "";
                string proxyUrl = "";
                string proxyPort = "";
                string proxyDomain = "";
                Microsoft.Win32.RegistryKey regkeyx = Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"));
                try
                {
                    int uploadSpeedInKbps = Convert.ToInt32((String)regkeyx.GetValue("UploadSpeedInKbps"));
                    useProxy = (String)regkeyx.GetValue("UseProxy");
                    proxyUID = (String)regkeyx.GetValue("ProxyUID");
                    proxyPassword = (String)regkeyx.GetValue("ProxyPassword");
                    proxyUrl = (String)regkeyx.GetValue("ProxyUrl");
                    proxyPort = (String)regkeyx.GetValue("ProxyPort");
                }
                catch
                {
                    // A failed registry read falls back to no proxy, unlike UploadFileEx1, which
                    // falls back to the system proxy.
                    useProxy = "N";
                    proxyUID = "";
                    proxyPassword = "";
                    proxyUrl = "";
                    proxyPort = "";
                }

                if (useProxy == "Y")
                {
                    ServicePointManager.Expect100Continue = false;
                    WebProxy proxy = new WebProxy("http://" + proxyUrl + ":" + proxyPort + "/");
                    if (!String.IsNullOrEmpty(proxyUID))
                    {
                        NetworkCredential nc = new NetworkCredential(proxyUID, proxyPassword);
                        if (proxyDomain.Length > 0)
                        {
                            nc.Domain = proxyDomain;
                        }
                        proxy.Credentials = nc;

                    }
                    webrequest.Proxy = proxy;
                }
                else if (useProxy == "A")
                {
                    webrequest.Proxy = WebRequest.DefaultWebProxy;
                }
                else
                {
                    webrequest.Proxy = null;
                }

                StringBuilder sb = new StringBuilder();
                if (querystring != null)
                {
                    foreach (string key in querystring.Keys)
                    {
                        sb.Append("--");
                        sb.Append(boundary);
                        sb.Append("\r\n");
                        sb.Append("Content-Disposition: form-data; name=\"");
                        sb.Append(key);
                        sb.Append("\"");
                        sb.Append("\r\n\r\n");
                        sb.Append(querystring.Get(key));
                        sb.Append("\r\n");
                    }
                }
                sb.Append("--");
                sb.Append(boundary);
                sb.Append("\r\n");
                sb.Append("Content-Disposition: form-data; name=\"");
                sb.Append(fileFormName);
                sb.Append("\"; filename=\"");
                sb.Append(fileName);
                sb.Append("\"");
                sb.Append("\r\n");
                sb.Append("Content-Type: ");
                sb.Append(contenttype);
                sb.Append("\r\n");
                sb.Append("\r\n");

                string postHeader = sb.ToString();
                byte[] stringRequestByte = Encoding.UTF8.GetBytes(postHeader);
                byte[] boundaryBytes = Encoding.ASCII.GetBytes("\r\n--" + boundary + "\r\n");

                FileStream fileStream = new FileStream(uploadfile, System.IO.FileMode.Open, System.IO.FileAccess.Read);
                // ContentLength must match the part headers, file bytes and closing boundary
                // written below, byte for byte.
                long contentLength = stringRequestByte.Length + fileStream.Length + boundaryBytes.Length;

                webrequest.ContentLength = contentLength;
                Stream postStream = webrequest.GetRequestStream();


                postStream.Write(stringRequestByte, 0, stringRequestByte.Length);

                byte[] buffer = new byte[(int)Math.Min(4096L, fileStream.Length)];
                int bytesRead = 0;
                int writeStart = 0;


                int progressStart = 0;

                while ((bytesRead = fileStream.Read(buffer, 0, buffer.Length)) != 0)
                {
                    // Write the file data directly to the Stream, rather than serializing it to a string.

                    writeStart = writeStart + bytesRead;
                    if (writeStart - progressStart > 102400)
                    {
                        progressStart = writeStart;
                        // The source file is checked about every 100 KB; if it is gone, the method
                        // returns null with the streams still open.
                        if (File.Exists(this.originalFilePath) == false)
                        {
                            return null;
                        }
                    }

                    postStream.Write(buffer, 0, bytesRead);

                    // Each chunk updates the tray timestamp and the processed-size counters.
                    // Non-backup files always go to the sync-folder key here, with no check of
                    // mainSyncFolderPath.
                    regkeyx.SetValue("SystemTrayStatus", System.DateTime.Now.Year + "/" + System.DateTime.Now.Month + "/" + System.DateTime.Now.Day + " " + System.DateTime.Now.Hour + ":" + System.DateTime.Now.Minute + ":" + System.DateTime.Now.Second);
                    
                    updateOnProcessingFileValue("OnProcessingUploadFile", "ProcessedSize", writeStart.ToString());
                    if (isBackup == true)
                    {
                        updateOnProcessingFileValue("OnProcessingBackupFile", "ProcessedSize", writeStart.ToString());
                    }
                    else
                    {
                        updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "ProcessedSize", writeStart.ToString());
                    }
                }
                postStream.Write(boundaryBytes, 0, boundaryBytes.Length);

                StreamReader responseReader = new StreamReader(webrequest.GetResponse().GetResponseStream());


                fileStream.Close();
                regkeyx.Close();
                regkeyx = null;

                try
                {
                    Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\ECAREME\\OmniStore\\YoStore"), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue("LCTWS", "");
                }
                catch { }

                return responseReader.ReadToEnd();
            }
            catch (System.Net.WebException wex)
            {
                logger.debugLog("ERROR", "WebUpload UploadFileEx error, message = " + wex.Message + ", stack trace = " + wex.StackTrace);
                this.SURL1.inwebRelayURL_lastConnFail = true;
                try
                {
                    Reg_GetCurrentUser(GetRealProductCurrentUserRegPath("Software\\ECAREME\\OmniStore\\YoStore"), Microsoft.Win32.RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue("LCTWS", "1");
                }
                catch { }
                // Both failure paths set progressValue to 100 and return null, so callers must
                // check for null before reading the reply.
                progressValue = 100;
                return null;
            }
            catch
            {
                progressValue = 100;
                return null;
            }
        }
        /// <summary>
        /// An ICertificatePolicy that accepts a server certificate only when the reported problem
        /// code is 0.
        /// </summary>
        internal class TrustAllCertificatePolicy : System.Net.ICertificatePolicy
        {
            public TrustAllCertificatePolicy()
            { }
            /// <summary>
            /// The problem argument is the certificate error code that the framework passes in; any
            /// non-zero code makes this method return false.
            /// </summary>
            public bool CheckValidationResult(ServicePoint sp, System.Security.Cryptography.X509Certificates.X509Certificate cert, WebRequest req, int problem)
            {
                return problem == 0;
            }



        }

    }
}
