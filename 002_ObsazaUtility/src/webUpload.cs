using System;
using System.IO;
using System.Xml;
using System.Net;
using System.Text;
using System.Linq;
using System.Security.Cryptography;
using System.Web;
using Microsoft.Win32;
using System.Text.RegularExpressions;
using System.IO.Compression;
using System.Collections.Specialized;
using System.Globalization;
using System.Threading;
using weldeBex;
using RalvoRio;
using System.Security.Cryptography.X509Certificates;

namespace Obsaza.Utility
{
	/// <summary>
	/// Per-upload state lives in the public fields at the end of the class, which callers set
	/// before calling uploadAFile, uploadAFile_Directupload or UploadFileEx; the constructor only
	/// receives the shared helpers.
	/// </summary>
	internal class webUpload
	{
		/// <summary>
		/// Folder under the roaming application data directory; the trailing separator lets a file
		/// name be appended directly.
		/// </summary>
		private static string logpath { get; } = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + Path.DirectorySeparatorChar.ToString() + "BRIVERIA WebStorage" + Path.DirectorySeparatorChar.ToString();

		/// <summary>
		/// Keeps references to the shared helpers: PF supplies the Windows version and machine ID,
		/// logger takes debug output, and inAAA supplies the token put in every relay URL and
		/// receives the status callbacks.
		/// </summary>
		public webUpload(ref PublicFunction inPF, ref LogHandler inlogger, ref Yostore.AAA AAAH)
		{
			this.PF = inPF;
			this.inAAA = AAAH;
			this.logger = inlogger;
		}

		/// <summary>
		/// Falls back to the built-in product name only when the field is exactly empty; a null
		/// field is returned as null.
		/// </summary>
		private string ProductFullName()
		{
			if (this.strProductFullName == "")
			{
				return "BRIVERIA WebStorage";
			}
			return this.strProductFullName;
		}

		/// <summary>
		/// Rewrites a registry path to sit under the product-specific subkey whenever
		/// strProductName is set. For example, with the name "abc",
		/// "software\obsaza\omnistore\yostore" becomes "software\obsaza\omnistore\abc". A
		/// rewritten path is also lowercased.
		/// </summary>
		private string GetRealProductCurrentUserRegPath(string RegPath)
		{
			string text = RegPath;
			string str = "software\\obsaza\\omnistore";
			if (this.strProductName.Length != 0)
			{
				// A path that already names the product subkey is returned as given, with its
				// original casing.
				if (RegPath.ToLower().IndexOf(str + "\\" + this.strProductName) >= 0)
				{
					text = RegPath;
				}
				else if (RegPath.ToLower().IndexOf(str + "\\yostore") >= 0)
				{
					text = RegPath.ToLower().Replace(str + "\\yostore", str + "\\" + this.strProductName);
				}
				else
				{
					// With no yostore segment, the product name is inserted right after the
					// omnistore segment, so "software\obsaza\omnistore\stat" becomes
					// "software\obsaza\omnistore\abc\stat" for the name "abc"; a path without the
					// base segment comes back lowercased but otherwise unchanged.
					text = RegPath.ToLower().Replace(str, str + "\\" + this.strProductName);
				}
			}
			return text;
		}

		/// <summary>
		/// CreateSubKey opens the key or creates it if missing; any failure is logged and yields
		/// null, which makes the GetValue calls inside the callers' try blocks throw and sends
		/// those callers to their default values.
		/// </summary>
		private RegistryKey Reg_GetCurrentUser(string regPath)
		{
			RegistryKey result;
			try
			{
				result = Registry.CurrentUser.CreateSubKey(regPath, RegistryKeyPermissionCheck.ReadWriteSubTree);
			}
			catch (Exception ex)
			{
				this.logger.debugLog("INFO", "Reg_GetCurrentUser1 error:" + ex.Message);
				result = null;
			}
			return result;
		}

		/// <summary>
		/// Same as the overload above but lets the caller pick the permission check; the LCTWS
		/// writes use it with ReadWriteSubTree.
		/// </summary>
		private RegistryKey Reg_GetCurrentUser(string regPath, RegistryKeyPermissionCheck RegistryKeyPermission)
		{
			RegistryKey result;
			try
			{
				result = Registry.CurrentUser.CreateSubKey(regPath, RegistryKeyPermission);
			}
			catch (Exception ex)
			{
				this.logger.debugLog("INFO", "Reg_GetCurrentUser2 error:" + ex.Message);
				result = null;
			}
			return result;
		}

		/// <summary>
		/// Sends the whole file at filePath as one multipart POST to the directupload endpoint,
		/// with the token as a path segment, and returns the server's reply, or "" when anything
		/// fails.
		/// </summary>
		public string uploadAFile_Directupload()
		{
			this.logger.debugLog("INFO", "uploadAFile_Directupload starts");
			string result = "";
			try
			{
				NameValueCollection nameValueCollection = new NameValueCollection();
				// The form fields are both appended to the URL and repeated as form-data parts by
				// UploadFileEx1, so each value must already be in its final encoded form here.
				nameValueCollection["pa"] = this.parentFolderID;
				string text = Path.GetDirectoryName(this.filePath);
				// Keeps only the last folder name: for "C:\a\b\f.txt" the directory is "C:\a\b"
				// and the text becomes "b"; with no backslash, LastIndexOf gives -1 and the whole
				// string is kept.
				text = text.Substring(text.LastIndexOf('\\') + 1);
				nameValueCollection["d"] = HttpUtility.UrlEncode(SimpleBase64.Encode(text));
				nameValueCollection["u"] = "";
				// A fresh GUID per call, Base64 encoded and then URL encoded, so no two direct
				// uploads share this value.
				nameValueCollection["pr"] = HttpUtility.UrlEncode(SimpleBase64.Encode(Guid.NewGuid().ToString()));
				// "system.new" is the marker this class uses for a file that has no server ID yet.
				nameValueCollection["fi"] = "system.new";
				// Group-aware case: the upload is made on behalf of another user ID, so the igw
				// flag and the Base64 program key are added; the same test recurs throughout the
				// class.
				if (this.inUserId != this.userID && !string.IsNullOrEmpty(this.inUserId))
				{
					this.logger.debugLog("INFO", "uploadAFile_Directupload sid:" + this.sid);
					// The key itself is never logged, only whether it is set.
					this.logger.debugLog("INFO", "uploadAFile_Directupload stringProgKey:" + (string.IsNullOrEmpty(this.stringProgKey) ? "" : "***"));
					nameValueCollection["igw"] = "1";
					nameValueCollection["atrz"] = HttpUtility.UrlEncode(SimpleBase64.Encode(this.stringProgKey));
				}
				string uploadURL = this.SURL1.webRelayURL + "/webrelay/directupload/" + this.inAAA.tokenString() + "/";
				result = this.UploadFileEx1(this.filePath, uploadURL, "", this.fileName, "", nameValueCollection, null);
			}
			catch (Exception ex)
			{
				this.logger.debugLog("ERROR", "uploadAFile_Directupload error:" + ex.Message);
			}
			this.logger.debugLog("INFO", "uploadAFile_Directupload end");
			return result;
		}

		private string GetMachineName()
		{
			string text = Environment.MachineName;
			if (text.Length > 20)
			{
				text = text.Substring(0, 20);
			}
			return SimpleBase64.Encode(text);
		}

		/// <summary>
		/// Builds and sends a multipart/form-data POST: each querystring pair goes both into the
		/// URL and into its own form part, followed by one file part and a closing boundary.
		/// ContentLength is computed before writing, so the header bytes, file bytes and trailer
		/// written below must add up to exactly that number. Returns the response body, or "" on
		/// any failure; an HTTP 403 also triggers CallApiStatus2OP.
		/// </summary>
		private string UploadFileEx1(string uploadfile, string url, string fileFormName, string fileName, string contenttype, NameValueCollection querystring, CookieContainer cookies)
		{
			this.logger.debugLog("INFO", "UploadFileEx starts");
			try
			{
				if (fileFormName == null || fileFormName.Length == 0)
				{
					fileFormName = "file";
				}
				if (contenttype == null || contenttype.Length == 0)
				{
					contenttype = "application/octet-stream";
				}
				// Query text starts as "?" and gets "&" before every pair except the first, so
				// pa=5 and fi=system.new give "?pa=5&fi=system.new"; values are appended as
				// stored, without further encoding.
				string text = "?";
				if (querystring != null)
				{
					foreach (string key in querystring.Keys)
					{
						if (text != "?")
						{
							text += "&";
						}
						text = text + key + "=" + querystring.Get(key);
					}
				}
				// Boundary is ten dashes plus the current tick count in hex, so it changes on
				// every call.
				string text2 = "----------" + DateTime.Now.Ticks.ToString("x");
				HttpWebRequest httpWebRequest = (HttpWebRequest)WebRequest.Create(new Uri(url) + text);
				string text3 = "Cookie=OMNISTORE_VER=1_0;";
				// inlastCommand adds data about the previous request; postData and
				// UploadBinaryFile feed it through setLastCommandData.
				text3 = this.inlastCommand.AddLastCommandToHeader(text3);
				// The cookie carries client version, manufacturer, product, Windows major and
				// minor version, session ID and a tick-based rand value, so no two requests send
				// the same cookie text.
				text3 = string.Concat(new object[]
				{
					text3,
					";c=0;v=",
					this.versionString,
					";BRIVETIX_MANU=",
					this.stringManufacturer,
					";BRIVETIX_PROD=",
					this.stringProductName,
					";OS_VER=",
					Convert.ToString(this.PF.GetWindowsVersion().Major),
					" ",
					Convert.ToString(this.PF.GetWindowsVersion().Minor),
					";sid=",
					this.sid,
					";rand=",
					DateTime.Now.Ticks
				});
				// The cookie goes in as a raw header, not through a CookieContainer.
				httpWebRequest.Headers.Add("Cookie", text3);
				httpWebRequest.Headers.Add("x-asc-sid", this.sid);
				httpWebRequest.Headers.Add("x-asc-os-version", this.PF.GetWindowsVersionName());
				httpWebRequest.Headers.Add("x-asc-sid-version", this.versionString);
				httpWebRequest.Headers.Add("x-asc-device-name", this.GetMachineName());
				httpWebRequest.Headers.Add("x-asc-device-maker", this.stringManufacturer);
				httpWebRequest.Headers.Add("x-asc-device-model", this.stringProductName);
				// In this method the group-aware Authorization header is the program key itself,
				// whereas the other request builders send the HMAC signature from
				// makeAuthorizeString.
				if (this.inUserId != this.userID && !string.IsNullOrEmpty(this.inUserId))
				{
					httpWebRequest.Headers.Add("Authorization", this.stringProgKey);
				}
				httpWebRequest.ContentType = "multipart/form-data; boundary=" + text2;
				httpWebRequest.Method = "POST";
				// -1 is Timeout.Infinite, so the request waits for the server with no time limit.
				httpWebRequest.Timeout = -1;
				int num = 0;
				string text4 = "";
				string userName = "";
				string password = "";
				string text5 = "";
				string text6 = "";
				string domain = "";
				// A missing value makes GetValue return null, the string cast keeps null and
				// Convert.ToInt32(null) gives 0, so only a failure to open the key reaches the
				// catch; there UseProxy defaults to "A" (system proxy), while AddProxy, postData
				// and UploadFileEx default to "N".
				RegistryKey registryKey = this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"));
				try
				{
					num = Convert.ToInt32((string)registryKey.GetValue("UploadSpeedInKbps"));
					text4 = (string)registryKey.GetValue("UseProxy");
					userName = (string)registryKey.GetValue("ProxyUID");
					password = (string)registryKey.GetValue("ProxyPassword");
					text5 = (string)registryKey.GetValue("ProxyUrl");
					text6 = (string)registryKey.GetValue("ProxyPort");
				}
				catch
				{
					num = 0;
					text4 = "A";
					userName = "";
					password = "";
					text5 = "";
					text6 = "";
				}
				if (text4 == "Y")
				{
					// ServicePointManager is process-wide, so turning off Expect: 100-continue
					// here affects every later request in the process.
					ServicePointManager.Expect100Continue = false;
					string address = "http://" + text5 + ":" + text6 + "/";
					this.proxy = new WebProxy(address);
					if (userName.Length > 0)
					{
						NetworkCredential networkCredential = new NetworkCredential(userName, password);
						if (domain.Length > 0)
						{
							networkCredential.Domain = domain;
						}
						this.proxy.Credentials = networkCredential;
					}
					httpWebRequest.Proxy = this.proxy;
				}
				else if (text4 == "A")
				{
					httpWebRequest.Proxy = WebRequest.DefaultWebProxy;
				}
				else
				{
					httpWebRequest.Proxy = null;
				}
				// One form-data part per querystring key, each opened by "--" and the boundary and
				// holding the raw value after a blank line.
				StringBuilder stringBuilder = new StringBuilder();
				if (querystring != null)
				{
					foreach (string text7 in querystring.Keys)
					{
						stringBuilder.Append("--");
						stringBuilder.Append(text2);
						stringBuilder.Append("\r\n");
						stringBuilder.Append("Content-Disposition: form-data; name=\"");
						stringBuilder.Append(text7);
						stringBuilder.Append("\"");
						stringBuilder.Append("\r\n\r\n");
						stringBuilder.Append(querystring.Get(text7));
						stringBuilder.Append("\r\n");
					}
				}
				stringBuilder.Append("--");
				stringBuilder.Append(text2);
				stringBuilder.Append("\r\n");
				// The single file part; fileName becomes the filename attribute and contenttype
				// its Content-Type.
				stringBuilder.Append("Content-Disposition: form-data; name=\"");
				stringBuilder.Append(fileFormName);
				stringBuilder.Append("\"; filename=\"");
				stringBuilder.Append(fileName);
				stringBuilder.Append("\"");
				stringBuilder.Append("\r\n");
				stringBuilder.Append("Content-Type: ");
				stringBuilder.Append(contenttype);
				stringBuilder.Append("\r\n");
				stringBuilder.Append("\r\n");
				string s = stringBuilder.ToString();
				// The header text is encoded as UTF-8 so non-ASCII form values and file names
				// survive, while the trailer holds only ASCII.
				byte[] bytes = Encoding.UTF8.GetBytes(s);
				byte[] bytes2 = Encoding.ASCII.GetBytes("\r\n--" + text2 + "\r\n");
				FileStream fileStream = null;
				long num2 = 0L;
				byte[] buffer = new byte[0];
				// With no file path only the form parts and the trailer are sent and the buffer
				// stays empty.
				if (string.IsNullOrEmpty(uploadfile))
				{
					num2 = (long)(bytes.Length + bytes2.Length);
				}
				else
				{
					fileStream = new FileStream(uploadfile, FileMode.Open, FileAccess.Read);
					num2 = (long)(bytes.Length + bytes2.Length) + fileStream.Length;
					// The buffer holds at most 4096 bytes; a zero-length file gets a zero-length
					// buffer, so the first Read returns 0 and the copy loop ends at once.
					buffer = new byte[checked((uint)Math.Min(4096L, fileStream.Length))];
				}
				// Must equal the bytes written below, or the request fails.
				httpWebRequest.ContentLength = num2;
				Stream requestStream = httpWebRequest.GetRequestStream();
				requestStream.Write(bytes, 0, bytes.Length);
				if (fileStream != null)
				{
					int num3 = 0;
					int num4 = 0;
					int num5 = 0;
					// Copies the file to the request stream in buffer-sized chunks; num4 counts
					// bytes read and num5 marks each point past 102400 bytes.
					while ((num3 = fileStream.Read(buffer, 0, buffer.Length)) != 0)
					{
						num4 += num3;
						if (num4 - num5 > 102400)
						{
							num5 = num4;
						}
						requestStream.Write(buffer, 0, num3);
					}
				}
				requestStream.Write(bytes2, 0, bytes2.Length);
				// GetResponse sends the finished body and waits for the reply, which is returned
				// as text.
				WebResponse response = httpWebRequest.GetResponse();
				Stream responseStream = response.GetResponseStream();
				StreamReader streamReader = new StreamReader(responseStream);
				this.logger.debugLog("INFO", "uploadAFile_Directupload webrequest url" + url);
				string text8 = streamReader.ReadToEnd();
				this.logger.debugLog("INFO", "uploadAFile_Directupload rstr len" + text8.Length);
				if (fileStream != null)
				{
					fileStream.Close();
				}
				registryKey.Close();
				registryKey = null;
				return text8;
			}
			catch (WebException ex)
			{
				this.SURL1.inwebRelayURL_lastConnFail = true;
				if (ex.Status == WebExceptionStatus.ProtocolError && ex.Response != null)
				{
					HttpWebResponse httpWebResponse = (HttpWebResponse)ex.Response;
					if (httpWebResponse.StatusCode == HttpStatusCode.Forbidden)
					{
						this.CallApiStatus2OP();
					}
				}
				return "";
			}
			catch (Exception ex2)
			{
				this.logger.debugLog("ERROR", "uploadfileex web error:" + ex2.Message + "\n" + ex2.StackTrace);
			}
			return "";
		}

		/// <summary>
		/// HMAC-SHA1 with ASCII bytes for both key and input, returned as plain Base64; doHMacSH1
		/// below differs by using UTF-8 and URL-encoding the result.
		/// </summary>
		public string HMACSHA1Encode(string key, string inString)
		{
			HMACSHA1 hmacsha = new HMACSHA1(Encoding.ASCII.GetBytes(key));
			return Convert.ToBase64String(hmacsha.ComputeHash(Encoding.ASCII.GetBytes(inString)));
		}

		/// <summary>
		/// Milliseconds between the given DateTime and 1970-01-01, rounded to a whole number; the
		/// argument is used as given, so DateTime.Now yields local wall-clock time, and 1970-01-02
		/// 00:00 yields 86400000.
		/// </summary>
		public static double GetTimestamp(DateTime now)
		{
			double totalHours = TimeZone.CurrentTimeZone.GetUtcOffset(DateTime.Now).TotalHours;
			DateTime t = new DateTime(1970, 1, 1);
			double num = now.Subtract(t).TotalMilliseconds;
			return (double)Convert.ToInt64(num);
		}

		/// <summary>
		/// UTF-8 key and input, Base64 of the HMAC-SHA1 digest, then URL-encoded with uppercase
		/// escapes, so a Base64 tail "+/=" becomes "%2B%2F%3D".
		/// </summary>
		public static string doHMacSH1(string input, string key)
		{
			string result = "";
			byte[] bytes = Encoding.UTF8.GetBytes(key);
			using (HMACSHA1 hmacsha = new HMACSHA1(bytes))
			{
				byte[] inArray = hmacsha.ComputeHash(Encoding.UTF8.GetBytes(input));
				string value = Convert.ToBase64String(inArray);
				result = webUpload.UrlEncodeUpperCase(value);
			}
			return result;
		}

		/// <summary>
		/// HttpUtility.UrlEncode writes lowercase hex escapes; the regex uppercases only the two
		/// digits after each "%", so "a=b&amp;c" becomes "a%3db%26c" and then "a%3Db%26c", leaving
		/// the other letters alone.
		/// </summary>
		public static string UrlEncodeUpperCase(string value)
		{
			value = HttpUtility.UrlEncode(value);
			return Regex.Replace(value, "(%[0-9a-f][0-9a-f])", (Match match) => match.ToString().ToUpper());
		}

		/// <summary>
		/// Builds the group-aware Authorization value: the nonce equals the timestamp T, the base
		/// string "nonce=T&amp;signature_method=HMAC-SHA1&amp;timestamp=T" is URL-encoded with
		/// uppercase escapes and signed with stringProgKey, and the result reads
		/// signature_method="HMAC-SHA1",timestamp="T",nonce="T",signature="...". With T = 86400000
		/// the signed text is
		/// "nonce%3D86400000%26signature_method%3DHMAC-SHA1%26timestamp%3D86400000". Each call
		/// takes a new timestamp, so callers rebuild it per request.
		/// </summary>
		public string makeAuthorizeString()
		{
			string text = "HMAC-SHA1";
			string s = Convert.ToString(webUpload.GetTimestamp(DateTime.Now));
			string text2 = s;
			StringBuilder stringBuilder = new StringBuilder();
			stringBuilder.Append("nonce=").Append(text2).Append("&signature_method=").Append(text).Append("&timestamp=").Append(s);
			string input = webUpload.UrlEncodeUpperCase(stringBuilder.ToString());
			string value = webUpload.doHMacSH1(input, this.stringProgKey);
			StringBuilder stringBuilder2 = new StringBuilder();
			stringBuilder2.Append("signature_method=\"").Append(text).Append("\",").Append("timestamp=\"").Append(s).Append("\",").Append("nonce=\"").Append(text2).Append("\",").Append("signature=\"").Append(value).Append("\"");
			return stringBuilder2.ToString();
		}

		/// <summary>
		/// Decodes a stored registry value with two StringDecrypt passes, the inner one keyed:
		/// "Encrypt2:" values use the machine ID from GetPcId2, "Encrypt:" or unprefixed values use
		/// the pcid argument. Any failure gives "". The SimpleEncrypt helper is created on first
		/// use and then reused.
		/// </summary>
		private string RegistryDecode(string pcid, string value)
		{
			if (this.enc == null)
			{
				this.enc = new SimpleEncrypt();
			}
			string result;
			try
			{
				if (value.StartsWith("Encrypt2:"))
				{
					value = value.Substring("Encrypt2:".Length);
					value = this.enc.StringDecrypt(this.enc.StringDecrypt(value, this.GetPcId2()));
				}
				else if (value.StartsWith("Encrypt:"))
				{
					value = value.Substring("Encrypt:".Length);
					value = this.enc.StringDecrypt(this.enc.StringDecrypt(value, pcid));
				}
				else
				{
					value = this.enc.StringDecrypt(this.enc.StringDecrypt(value, pcid));
				}
				result = value;
			}
			catch
			{
				result = "";
			}
			return result;
		}

		/// <summary>
		/// Machine identifier from the PNP device ID, falling back to the processor ID, normalized
		/// to 16 characters: a longer ID keeps its last 16, a shorter one is doubled until it
		/// reaches 16 and then cut, so "ABC123" becomes "ABC123ABC123ABC1". An empty result stays
		/// empty.
		/// </summary>
		private string GetPcId()
		{
			string text = WmiHandler.getPNPDeviceID();
			if (text.Length == 0)
			{
				text = WmiHandler.getProcessorId();
			}
			if (text.Length != 0)
			{
				if (text.Length > 16)
				{
					text = text.Substring(text.Length - 16, 16);
				}
				else
				{
					while (text.Length < 16)
					{
						text += text;
					}
					text = text.Substring(0, 16);
				}
			}
			return text;
		}

		/// <summary>
		/// Asks PF once and caches the result in PCID2; an empty answer is asked for again on the
		/// next call.
		/// </summary>
		private string GetPcId2()
		{
			if (string.IsNullOrEmpty(this.PCID2))
			{
				this.PCID2 = this.PF.GetPC_ID2();
			}
			return this.PCID2;
		}

		/// <summary>
		/// Logs and hands the access-denied condition to inAAA; called on HTTP 403 and on propfind
		/// status 2.
		/// </summary>
		private void CallApiStatus2OP()
		{
			this.logger.debugLog("Error", "WU CallApiStatus2OP End App2");
			this.inAAA.CallApiStatus2OP();
		}

		/// <summary>
		/// Passes the propfind status code ("20" or "22") on to inAAA after logging it.
		/// </summary>
		private void CallApiStatusNeedResetPwd(string inType)
		{
			this.logger.debugLog("Error", "WU CallApiStatusNeedResetPwd End App2" + inType);
			this.inAAA.CallApiStatusNeedResetPwd(inType);
		}

		/// <summary>
		/// Applies the proxy settings from the registry to an HttpWebRequest with the same
		/// Y/A/other rules as the inline blocks, defaulting to a direct connection ("N") when the
		/// key cannot be read; the built proxy is also kept in the proxy field.
		/// </summary>
		public void AddProxy(ref HttpWebRequest wc)
		{
			int num = 0;
			string enable = "";
			string userName = "";
			string password = "";
			string text = "";
			string text2 = "";
			string domain = "";
			RegistryKey registryKey = this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"));
			try
			{
				num = Convert.ToInt32((string)registryKey.GetValue("UploadSpeedInKbps"));
				enable = (string)registryKey.GetValue("UseProxy");
				userName = (string)registryKey.GetValue("ProxyUID");
				password = (string)registryKey.GetValue("ProxyPassword");
				text = (string)registryKey.GetValue("ProxyUrl");
				text2 = (string)registryKey.GetValue("ProxyPort");
			}
			catch
			{
				num = 0;
				enable = "N";
				userName = "";
				password = "";
				text = "";
				text2 = "";
			}
			if (enable == "Y")
			{
				ServicePointManager.Expect100Continue = false;
				string address = "http://" + text + ":" + text2 + "/";
				this.proxy = new WebProxy(address);
				if (userName.Length > 0)
				{
					NetworkCredential networkCredential = new NetworkCredential(userName, password);
					if (domain.Length > 0)
					{
						networkCredential.Domain = domain;
					}
					this.proxy.Credentials = networkCredential;
				}
				wc.Proxy = this.proxy;
				return;
			}
			if (enable == "A")
			{
				wc.Proxy = WebRequest.DefaultWebProxy;
				return;
			}
			wc.Proxy = null;
		}

		/// <summary>
		/// Same proxy rules as the HttpWebRequest overload, applied to a WebClient.
		/// </summary>
		public void AddProxy(ref WebClient wc)
		{
			int num = 0;
			string enable = "";
			string userName = "";
			string password = "";
			string text = "";
			string text2 = "";
			string domain = "";
			RegistryKey registryKey = this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"));
			try
			{
				num = Convert.ToInt32((string)registryKey.GetValue("UploadSpeedInKbps"));
				enable = (string)registryKey.GetValue("UseProxy");
				userName = (string)registryKey.GetValue("ProxyUID");
				password = (string)registryKey.GetValue("ProxyPassword");
				text = (string)registryKey.GetValue("ProxyUrl");
				text2 = (string)registryKey.GetValue("ProxyPort");
			}
			catch
			{
				num = 0;
				enable = "N";
				userName = "";
				password = "";
				text = "";
				text2 = "";
			}
			if (enable == "Y")
			{
				ServicePointManager.Expect100Continue = false;
				string address = "http://" + text + ":" + text2 + "/";
				this.proxy = new WebProxy(address);
				if (userName.Length > 0)
				{
					NetworkCredential networkCredential = new NetworkCredential(userName, password);
					if (domain.Length > 0)
					{
						networkCredential.Domain = domain;
					}
					this.proxy.Credentials = networkCredential;
				}
				wc.Proxy = this.proxy;
				return;
			}
			if (enable == "A")
			{
				wc.Proxy = WebRequest.DefaultWebProxy;
				return;
			}
			wc.Proxy = null;
		}

		/// <summary>
		/// Runs the resumable upload: hash, initbinaryupload, resumebinaryupload through
		/// UploadBinaryFile, then finishbinaryupload. Returns the server's XML (or a synthesized
		/// finish reply on dedup), and "&lt;status&gt;999&lt;/status&gt;" when hashing, sending or
		/// an unexpected step fails. The registry transaction entry is cleared when init fails, on
		/// status 220 from resume, and after a successful finish, and kept otherwise so a later
		/// call can resume.
		/// </summary>
		public string uploadAFile()
		{
			bool flag = false;
			WebClient webClient;
			try
			{
				this.logger.debugLog("INFO", "upload a file start:" + this.originalFilePath);
				this.logger.debugLog("INFO", "upload a file ShowAllLog:" + this.ShowAllLog.ToString());
				string text = "";
				string text2 = "";
				string text3 = "";
				long num = 0L;
				string transactionID = "";
				XmlDocument xmlDocument = new XmlDocument();
				xmlDocument.XmlResolver = null;
				// Marks the file as being indexed while the hash is computed and clears the mark
				// right after.
				this.updateIndexingStatus("1");
				FileStream fileStream = new FileStream(this.filePath, FileMode.Open, FileAccess.Read);
				DateTime now = DateTime.Now;
				try
				{
					byte[] value = null;
					// SHA-512 over the whole file as 128 lowercase hex characters without dashes;
					// when the managed class is refused because of FIPS policy the message
					// contains " FIPS ", flag is set and the upload continues without a checksum.
					SHA512 sha = new SHA512Managed();
					value = sha.ComputeHash(fileStream);
					this.hashValue = BitConverter.ToString(value).Replace("-", "").ToLower();
				}
				catch (Exception ex)
				{
					if (ex.Message.IndexOf(" FIPS ") > 0)
					{
						flag = true;
						this.logger.debugLog("INFO", "SHA512 Error FIPS - Pass checksum check!");
					}
					this.hashValue = "";
					this.logger.debugLog("INFO", "SHA512 Error So Pass SHA512:" + ex.Message);
				}
				this.updateIndexingStatus("0");
				fileStream.Close();
				DateTime now2 = DateTime.Now;
				// An empty hash is accepted only in the FIPS case; any other hashing failure ends
				// the upload with status 999.
				if (string.IsNullOrEmpty(this.hashValue))
				{
					if (!flag)
					{
						this.logger.debugLog("ERROR", "Not FIPS but checksum is null! sec:" + new TimeSpan(now2.Ticks - now.Ticks).TotalSeconds);
						return "<status>999</status>";
					}
				}
				// A transaction ID stored by an earlier interrupted attempt on the same path and
				// hash is sent back as tx so the server can continue it.
				transactionID = this.getTransID(this.originalFilePath, this.hashValue);
				this.logger.debugLog("INFO", "got transaction ID:" + transactionID);
				webClient = new WebClient();
				this.AddProxy(ref webClient);
				string text4 = "";
				// An existing server file is named with fi; "" and "system.new" both mean a new
				// file, so no fi is sent.
				if (this.fileID != "" && this.fileID != "system.new")
				{
					text4 = "&fi=" + this.fileID;
				}
				string text5 = "";
				if (transactionID != "")
				{
					text5 = "&tx=" + transactionID;
				}
				string text6 = "";
				if (this.isBackup)
				{
					text6 = "&bk=1";
				}
				string text7 = "";
				if (this.isLostFile)
				{
					this.logger.debugLog("INFO", "L files:" + this.fileID);
					text7 = "&ir=1";
				}
				// Group-aware uploads replace text7 with "&igw=1", so a lost file's "&ir=1" is not
				// sent in that case; the Authorization header carries a fresh HMAC signature.
				if (this.inUserId != this.userID && !string.IsNullOrEmpty(this.inUserId))
				{
					text7 = "&igw=1";
					string value2 = this.makeAuthorizeString();
					webClient.Headers.Add("Authorization", value2);
				}
				string text8 = "Cookie=OMNISTORE_VER=1_0;";
				text8 = this.inlastCommand.AddLastCommandToHeader(text8);
				text8 = string.Concat(new object[]
				{
					text8,
					";c=0;v=",
					this.versionString,
					";BRIVETIX_MANU=",
					this.stringManufacturer,
					";BRIVETIX_PROD=",
					this.stringProductName,
					";OS_VER=",
					Convert.ToString(this.PF.GetWindowsVersion().Major),
					" ",
					Convert.ToString(this.PF.GetWindowsVersion().Minor),
					";sid=",
					this.sid,
					";rand=",
					DateTime.Now.Ticks
				});
				webClient.Headers.Add("Cookie", text8);
				webClient.Headers.Add("x-asc-sid", this.sid);
				webClient.Headers.Add("x-asc-os-version", this.PF.GetWindowsVersionName());
				webClient.Headers.Add("x-asc-sid-version", this.versionString);
				webClient.Headers.Add("x-asc-device-name", this.GetMachineName());
				webClient.Headers.Add("x-asc-device-maker", this.stringManufacturer);
				webClient.Headers.Add("x-asc-device-model", this.stringProductName);
				string url = "";
				if (this.ShowAllLog)
				{
					this.logger.debugLog("INFO", "Upload File Start !! - " + this.fileName);
				}
				// Base64 name and attribute string are URL-encoded here; parent ID, hash and the
				// optional flags are appended as they stand.
				url = this.SURL1.webRelayURL + "/webrelay/initbinaryupload/?tk=" + this.inAAA.tokenString() + "&na=" + HttpUtility.UrlEncode(this.base64FileName) + "&at=" + HttpUtility.UrlEncode(this.attributeString) + "&fs=" + Convert.ToString(this.getFileSize(this.filePath)) + "&pa=" + this.parentFolderID + "&sg=" + this.hashValue + text4 + text6 + text5 + text7;
				if (this.ShowAllLog)
				{
					this.logger.debugLog("INFO", "Upload File Url - " + url);
				}
				try
				{
					// On a network error text stays "", the XML load below fails and is only
					// logged, and the status check then returns "" to the caller.
					text = webClient.DownloadString(url);
				}
				catch (WebException ex2)
				{
					this.SURL1.inwebRelayURL_lastConnFail = true;
					if (ex2.Status == WebExceptionStatus.ProtocolError && ex2.Response != null)
					{
						HttpWebResponse httpWebResponse = (HttpWebResponse)ex2.Response;
						if (httpWebResponse.StatusCode == HttpStatusCode.Forbidden)
						{
							this.CallApiStatus2OP();
						}
					}
				}
				if (this.ShowAllLog)
				{
					this.logger.debugLog("INFO", "Upload File initbinaryupload send 1:" + text);
				}
				try
				{
					xmlDocument.LoadXml(text);
				}
				catch
				{
					this.logger.debugLog("INFO", "initbinaryupload load xml error");
				}
				// Status 214 makes the client look up the existing file's ID by name in the parent
				// folder and repeat the init once with it; if the lookup gives "" or "system.new",
				// text4 keeps its earlier value.
				if (text.IndexOf("<status>214</status>") != -1)
				{
					this.fileID = this.getCurrentFileID(this.parentFolderID, this.fileName);
					if (this.fileID != "" && this.fileID != "system.new")
					{
						text4 = "&fi=" + this.fileID;
					}
					url = this.SURL1.webRelayURL + "/webrelay/initbinaryupload/?tk=" + this.inAAA.tokenString() + "&na=" + HttpUtility.UrlEncode(this.base64FileName) + "&at=" + HttpUtility.UrlEncode(this.attributeString) + "&fs=" + Convert.ToString(this.getFileSize(this.filePath)) + "&pa=" + this.parentFolderID + "&sg=" + this.hashValue + text4 + text6 + text5 + text7;
					if (this.ShowAllLog)
					{
						this.logger.debugLog("INFO", "Upload File initbinaryupload url:" + url);
					}
					try
					{
						text = webClient.DownloadString(url);
					}
					catch (WebException ex3)
					{
						this.SURL1.inwebRelayURL_lastConnFail = true;
						if (ex3.Status == WebExceptionStatus.ProtocolError && ex3.Response != null)
						{
							HttpWebResponse httpWebResponse2 = (HttpWebResponse)ex3.Response;
							if (httpWebResponse2.StatusCode == HttpStatusCode.Forbidden)
							{
								this.CallApiStatus2OP();
							}
						}
					}
					try
					{
						xmlDocument.LoadXml(text);
					}
					catch
					{
						this.logger.debugLog("INFO", "initbinaryupload load xml error");
					}
					if (this.ShowAllLog)
					{
						this.logger.debugLog("INFO", "Upload File initbinaryupload send 2:" + text);
					}
				}
				// Any reply without status 0 clears the stored transaction and is returned
				// unchanged, so the caller sees the server's own status.
				if (text.IndexOf("<status>0</status>") == -1)
				{
					if (this.ShowAllLog)
					{
						this.logger.debugLog("ERROR", "initbinaryupload error:" + text);
					}
					this.setTransID(this.originalFilePath, this.hashValue, "");
					webClient = null;
					if (this.ShowAllLog)
					{
						this.logger.debugLog("INFO", "Upload File initbinaryupload Fail - " + this.fileName);
					}
					return text;
				}
				this.logger.debugLog("INFO", "init ok");
				XmlNodeList xmlNodeList = xmlDocument.SelectNodes("initbinaryupload");
				try
				{
					// A fileid in the init reply means the server already has this content, so no
					// bytes are sent.
					text2 = xmlNodeList.Item(0).SelectNodes("fileid").Item(0).InnerText;
				}
				catch
				{
					text2 = "";
				}
				if (text2 != "")
				{
					this.logger.debugLog("INFO", "file dedup");
					// Builds a finish-style reply so callers handle a deduplicated file like a
					// completed upload.
					text = "<finishbinaryupload><status>0</status><fileid>" + text2 + "</fileid></finishbinaryupload>";
					webClient = null;
					if (this.ShowAllLog)
					{
						this.logger.debugLog("INFO", "Upload File dedup !! - " + this.fileName);
					}
					return text;
				}
				try
				{
					// Offset is how many bytes the server already holds for this transaction; a
					// missing or unparsable value starts from 0.
					num = Convert.ToInt64(xmlNodeList.Item(0).SelectNodes("offset").Item(0).InnerText);
				}
				catch
				{
					num = 0L;
				}
				// The transid element is required; without it the exception reaches the outer
				// catch and the call returns status 999.
				transactionID = xmlNodeList.Item(0).SelectNodes("transid").Item(0).InnerText;
				if (this.fileID != "" && this.fileID != "system.new")
				{
					try
					{
						// Only for existing files: the server's latest checksum is passed back as
						// lsg when finishing.
						text3 = xmlNodeList.Item(0).SelectNodes("latestchecksum").Item(0).InnerText;
					}
					catch
					{
						text3 = "";
					}
				}
				// Stored before sending data so an interrupted transfer can be resumed by the next
				// call.
				this.setTransID(this.originalFilePath, this.hashValue, transactionID);
				this.logger.debugLog("INFO", "set transaction ok");
				// Resume and finish send only igw; the lost-file flag is not repeated after init.
				if (this.inUserId != this.userID && !string.IsNullOrEmpty(this.inUserId))
				{
					text7 = "&igw=1";
				}
				else
				{
					text7 = "";
				}
				long fileSize = this.getFileSize(this.filePath);
				// Data is sent when the server holds nothing or less than the file size: a 10 MB
				// file with a 4 MB offset resumes at 4 MB, while an offset at or past the size
				// goes straight to finish.
				if (num == 0L || fileSize > num)
				{
					if (this.ShowAllLog)
					{
						this.logger.debugLog("INFO", "Upload File send data start - " + this.fileName);
					}
					try
					{
						string text9 = "";
						text9 = this.SURL1.webRelayURL + "/webrelay/resumebinaryupload/?tk=" + this.inAAA.tokenString() + "&tx=" + transactionID + text7;
						if (this.ShowAllLog)
						{
							this.logger.debugLog("INFO", "Upload File resumebinaryuploadUrl - " + text9);
						}
						// UploadBinaryFile returns null when the original file vanished, "" on
						// stop, send failure or size mismatch, and the server's reply otherwise.
						text = this.UploadBinaryFile(this.filePath, text9, num, fileSize);
						if (this.ShowAllLog)
						{
							this.logger.debugLog("INFO", "Upload File resumebinaryupload responseXML - " + text);
						}
					}
					catch (WebException ex4)
					{
						this.SURL1.inwebRelayURL_lastConnFail = true;
						if (ex4.Status == WebExceptionStatus.ProtocolError && ex4.Response != null)
						{
							HttpWebResponse httpWebResponse3 = (HttpWebResponse)ex4.Response;
							if (httpWebResponse3.StatusCode == HttpStatusCode.Forbidden)
							{
								this.CallApiStatus2OP();
							}
						}
					}
					if (this.ShowAllLog)
					{
						this.logger.debugLog("INFO", "Upload File send data End - " + this.fileName);
					}
					// Null and empty replies are both treated as a failed send.
					if (text == null)
					{
						webClient = null;
						if (this.ShowAllLog)
						{
							this.logger.debugLog("INFO", "Upload File fail no responseXML !! - " + this.fileName);
						}
						return "<status>999</status>";
					}
					if (text.Trim() == "")
					{
						webClient = null;
						if (this.ShowAllLog)
						{
							this.logger.debugLog("INFO", "Upload File fail no response !! - " + this.fileName);
						}
						return "<status>999</status>";
					}
					if (text.IndexOf("<status>0</status>") == -1)
					{
						// Status 220 drops the stored transaction so the next attempt starts
						// fresh; other failures keep it for a resume.
						if (text.IndexOf("<status>220</status>") != -1)
						{
							this.setTransID(this.originalFilePath, this.hashValue, "");
						}
						this.logger.debugLog("ERROR", "resumebinaryupload error:" + text);
						webClient = null;
						if (this.ShowAllLog)
						{
							this.logger.debugLog("INFO", "Upload File fail status not 0 !! - " + this.fileName);
						}
						return "<status>999</status>";
					}
				}
				this.logger.debugLog("INFO", "resume ok");
				string lsg = "";
				if (this.fileID != "" && this.fileID != "system.new")
				{
					lsg = "&lsg=" + text3;
				}
				// WebClient keeps headers across calls, so they are cleared and rebuilt with a new
				// rand tick and, for group-aware uploads, a new signature.
				webClient.Headers.Clear();
				if (this.inUserId != this.userID && !string.IsNullOrEmpty(this.inUserId))
				{
					text7 = "&igw=1";
					string value3 = this.makeAuthorizeString();
					webClient.Headers.Add("Authorization", value3);
				}
				string text10 = "Cookie=OMNISTORE_VER=1_0;";
				text10 = this.inlastCommand.AddLastCommandToHeader(text10);
				text10 = string.Concat(new object[]
				{
					text10,
					";c=0;v=",
					this.versionString,
					";BRIVETIX_MANU=",
					this.stringManufacturer,
					";BRIVETIX_PROD=",
					this.stringProductName,
					";OS_VER=",
					Convert.ToString(this.PF.GetWindowsVersion().Major),
					" ",
					Convert.ToString(this.PF.GetWindowsVersion().Minor),
					";sid=",
					this.sid,
					";rand=",
					DateTime.Now.Ticks
				});
				webClient.Headers.Add("Cookie", text10);
				webClient.Headers.Add("x-asc-sid", this.sid);
				webClient.Headers.Add("x-asc-os-version", this.PF.GetWindowsVersionName());
				webClient.Headers.Add("x-asc-sid-version", this.versionString);
				webClient.Headers.Add("x-asc-device-name", this.GetMachineName());
				webClient.Headers.Add("x-asc-device-maker", this.stringManufacturer);
				webClient.Headers.Add("x-asc-device-model", this.stringProductName);
				try
				{
					string text11 = "";
					// efu=1 is sent only when a checksum was computed, which is every case except
					// the FIPS fallback.
					if (!flag)
					{
						text11 = this.SURL1.webRelayURL + "/webrelay/finishbinaryupload/?efu=1&tk=" + this.inAAA.tokenString() + "&tx=" + transactionID + lsg + text7;
					}
					else
					{
						text11 = this.SURL1.webRelayURL + "/webrelay/finishbinaryupload/?tk=" + this.inAAA.tokenString() + "&tx=" + transactionID + lsg + text7;
					}
					if (this.ShowAllLog)
					{
						this.logger.debugLog("INFO", "Upload File finishbinaryuploadUrl - " + text11);
					}
					this.AddProxy(ref webClient);
					text = webClient.DownloadString(text11);
					if (this.ShowAllLog)
					{
						this.logger.debugLog("INFO", "Upload File finishbinaryupload responseXML - " + text);
					}
				}
				catch (WebException ex5)
				{
					// The init or resume reply held until now is no answer to the finish.
					text = "";
					this.SURL1.inwebRelayURL_lastConnFail = true;
					if (ex5.Status == WebExceptionStatus.ProtocolError && ex5.Response != null)
					{
						HttpWebResponse httpWebResponse4 = (HttpWebResponse)ex5.Response;
						if (httpWebResponse4.StatusCode == HttpStatusCode.Forbidden)
						{
							this.CallApiStatus2OP();
						}
					}
				}
				// Only a successful finish removes the transaction entry; a failed finish keeps it
				// so the file can be resumed.
				if (text.IndexOf("<status>0</status>") != -1)
				{
					this.logger.debugLog("INFO", "finish ok");
					this.setTransID(this.originalFilePath, this.hashValue, "");
				}
				else
				{
					this.logger.debugLog("ERROR", "finish error:" + text);
				}
				webClient = null;
				if (this.ShowAllLog)
				{
					this.logger.debugLog("INFO", "Upload File End !! - " + this.fileName);
				}
				return text;
			}
			catch (Exception ex6)
			{
				// Unexpected errors, including a missing transid or an unreadable file, end as
				// status 999.
				this.logger.debugLog("ERROR", "UploadAFile Error!" + ex6.Message + "\n" + ex6.StackTrace);
				webClient = null;
				return "<status>999</status>";
			}
		}

		/// <summary>
		/// Uses invariant culture with NumberStyles.Any, so values such as " 5 ", "-20" and "1,000"
		/// all pass.
		/// </summary>
		private bool IsNumeric(object Expression)
		{
			double num;
			return double.TryParse(Convert.ToString(Expression), NumberStyles.Any, NumberFormatInfo.InvariantInfo, out num);
		}

		/// <summary>
		/// Looks up a file's server ID by name with a propfind request and returns it, "" when not
		/// found or on an error status, or "NETWORK_ERROR" when postData reported status 999. The
		/// range check uses the parentFolderID field, while the request uses the currentFolderID
		/// argument.
		/// </summary>
		public string getCurrentFileID(string currentFolderID, string currentFileName)
		{
			if (this.IsNumeric(this.parentFolderID))
			{
				// IDs below -20 are refused, so -21 returns "" while -20 through any positive
				// number go ahead.
				if (Convert.ToInt64(this.parentFolderID) < -20L)
				{
					this.logger.debugLog("ERROR", "getCurrentFolderID: propfind parent folder id number over range:" + this.parentFolderID);
					return "";
				}
			}
			else
			{
				this.logger.debugLog("ERROR", "getCurrentFolderID: propfind parent folder id not Numeric:" + this.parentFolderID);
				return "";
			}
			// The scrip element is sent as "system.new" in every case.
			string text = "";
			if (text == "")
			{
				text = "system.new";
			}
			XmlDocument xmlDocument = new XmlDocument();
			xmlDocument.XmlResolver = null;
			string text2;
			string requestString;
			// For the user's own files the request names userID; for another user's files it names
			// inUserId, adds isshared and is sent with the HMAC Authorization header.
			if (string.IsNullOrEmpty(this.inUserId) || this.inUserId == this.userID)
			{
				requestString = string.Concat(new string[]
				{
					"<propfind><token>",
					this.inAAA.tokenString(),
					"</token><scrip>",
					text,
					"</scrip><userid>",
					this.userID,
					"</userid><parent>",
					currentFolderID,
					"</parent><find>",
					SimpleBase64.Encode(currentFileName),
					"</find><type>system.file</type></propfind>"
				});
				text2 = this.postData(this.SURL1.infoRelayURL + "/find/propfind/", requestString);
			}
			else
			{
				requestString = string.Concat(new string[]
				{
					"<propfind><token>",
					this.inAAA.tokenString(),
					"</token><scrip>",
					text,
					"</scrip><userid>",
					this.inUserId,
					"</userid><parent>",
					currentFolderID,
					"</parent><find>",
					SimpleBase64.Encode(currentFileName),
					"</find><type>system.file</type><isshared>1</isshared></propfind>"
				});
				text2 = this.postData(this.SURL1.infoRelayURL + "/find/propfind/", requestString, true);
			}
			string result;
			// Status texts are matched as substrings including the closing tag, so
			// "<status>2</status>" and "<status>20</status>" never match each other.
			if (text2.IndexOf("<status>2</status>") != -1)
			{
				this.CallApiStatus2OP();
				xmlDocument = null;
				result = "";
			}
			else if (text2.IndexOf("<status>20</status>") != -1)
			{
				xmlDocument = null;
				this.logger.debugLog("ERROR", "webupload propfind: status 20");
				this.CallApiStatusNeedResetPwd("20");
				result = "";
			}
			else if (text2.IndexOf("<status>22</status>") != -1)
			{
				xmlDocument = null;
				this.logger.debugLog("ERROR", "webupload propfind: status 22");
				this.CallApiStatusNeedResetPwd("22");
				result = "";
			}
			else if (text2.IndexOf("<status>999</status>") != -1)
			{
				// postData turns every network or request failure into status 999, which is
				// reported here as NETWORK_ERROR so callers can tell it from "not found".
				xmlDocument = null;
				result = "NETWORK_ERROR";
			}
			else if (text2.IndexOf("<status>0</status>") == -1)
			{
				xmlDocument = null;
				result = "";
			}
			else
			{
				string result2;
				try
				{
					if (string.IsNullOrEmpty(text2))
					{
						this.logger.debugLog("ERROR", "getCurrentFileID propfind return null");
						result2 = "";
					}
					else
					{
						xmlDocument.LoadXml(text2);
						XmlNodeList xmlNodeList = xmlDocument.SelectNodes("propfind");
						string innerText = xmlNodeList.Item(0).SelectNodes("type").Item(0).InnerText;
						// A type of "system.notfund" in the reply means no such file, which yields
						// "".
						if (innerText != "system.notfund")
						{
							result2 = xmlNodeList.Item(0).SelectNodes("id").Item(0).InnerText;
						}
						else
						{
							result2 = "";
						}
					}
				}
				catch
				{
					this.logger.debugLog("ERROR", "getCurrentFileID: Invalid XML.");
					result2 = "";
				}
				result = result2;
			}
			return result;
		}

		/// <summary>
		/// Writes the Indexing value under the upload-file key and then under exactly one of backup
		/// or main sync folder, the latter only when originalFilePath starts with
		/// mainSyncFolderPath, compared without regard to case.
		/// </summary>
		private void updateIndexingStatus(string status)
		{
			this.updateOnProcessingFileValue("OnProcessingUploadFile", "Indexing", status);
			string text = this.fileName;
			if (text.Length > 30)
			{
				text = text.Substring(0, 30) + "...";
			}
			if (this.isBackup)
			{
				this.updateOnProcessingFileValue("OnProcessingBackupFile", "Indexing", status);
				return;
			}
			if (this.originalFilePath.ToLower().StartsWith(this.mainSyncFolderPath.ToLower()))
			{
				this.updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "Indexing", status);
			}
		}

		/// <summary>
		/// Plain overload; sends without the group-aware Authorization header.
		/// </summary>
		public string postData(string rUrl, string dataStr)
		{
			return this.postData(rUrl, dataStr, false);
		}

		/// <summary>
		/// Sends dataStr as a UTF-8 body (POST) or, when empty, makes a GET, with the shared cookie
		/// and x-asc headers and optional Authorization. Returns the response text, "" when a gzip
		/// reply cannot be decoded, and "&lt;status&gt;999&lt;/status&gt;" for any exception. On
		/// the way it records a tray timestamp, reads the proxy and debug settings, throttles the
		/// upload when a speed limit is set, and records the request's timing with inlastCommand.
		/// </summary>
		public string postData(string rUrl, string dataStr, bool isgroupaware)
		{
			string text = dataStr;
			string text2 = "";
			try
			{
				WebRequest webRequest = WebRequest.Create(rUrl);
				if (dataStr.Length > 0)
				{
					webRequest.Method = "POST";
				}
				else
				{
					webRequest.Method = "GET";
				}
				int num = 0;
				string enable = "";
				string userName = "";
				string password = "";
				string text3 = "";
				string text4 = "";
				string domain = "";
				RegistryKey registryKey = this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"));
				// Browse, change-sequence and propfind requests do not update the tray timestamp;
				// others write fields without zero padding, so 9:07:02 is stored as 9:7:2.
				if (rUrl.IndexOf("/browse") < 0 && rUrl.IndexOf("/getallchangeseq") < 0 && rUrl.IndexOf("/propfind") < 0)
				{
					registryKey.SetValue("SystemTrayStatus", string.Concat(new object[]
					{
						DateTime.Now.Year,
						"/",
						DateTime.Now.Month,
						"/",
						DateTime.Now.Day,
						" ",
						DateTime.Now.Hour,
						":",
						DateTime.Now.Minute,
						":",
						DateTime.Now.Second
					}));
				}
				try
				{
					num = Convert.ToInt32((string)registryKey.GetValue("UploadSpeedInKbps"));
					enable = (string)registryKey.GetValue("UseProxy");
					userName = (string)registryKey.GetValue("ProxyUID");
					password = (string)registryKey.GetValue("ProxyPassword");
					text3 = (string)registryKey.GetValue("ProxyUrl");
					text4 = (string)registryKey.GetValue("ProxyPort");
				}
				catch
				{
					num = 0;
					enable = "N";
					userName = "";
					password = "";
					text3 = "";
					text4 = "";
					this.logger.debugLog("Error", "postData: Read proxy setting failed.");
				}
				try
				{
					// Only "1" turns detailed logging on; any other value leaves ShowAllLog as it
					// was.
					if ((string)registryKey.GetValue("DebugShowAll") == "1")
					{
						this.ShowAllLog = true;
					}
				}
				catch
				{
					this.ShowAllLog = false;
				}
				// The key is closed before any network traffic, so the request does not hold it
				// open.
				registryKey.Close();
				registryKey = null;
				if (enable == "Y")
				{
					ServicePointManager.Expect100Continue = false;
					string address = "http://" + text3 + ":" + text4 + "/";
					this.proxy = new WebProxy(address);
					if (userName.Length > 0)
					{
						NetworkCredential networkCredential = new NetworkCredential(userName, password);
						if (domain.Length > 0)
						{
							networkCredential.Domain = domain;
						}
						this.proxy.Credentials = networkCredential;
					}
					webRequest.Proxy = this.proxy;
				}
				else if (enable == "A")
				{
					webRequest.Proxy = WebRequest.DefaultWebProxy;
				}
				else
				{
					webRequest.Proxy = null;
				}
				string text5 = "Cookie=OMNISTORE_VER=1_0;";
				text5 = this.inlastCommand.AddLastCommandToHeader(text5);
				text5 = string.Concat(new object[]
				{
					text5,
					";c=0;v=",
					this.versionString,
					";BRIVETIX_MANU=",
					this.stringManufacturer,
					";BRIVETIX_PROD=",
					this.stringProductName,
					";OS_VER=",
					Convert.ToString(this.PF.GetWindowsVersion().Major),
					" ",
					Convert.ToString(this.PF.GetWindowsVersion().Minor),
					";sid=",
					this.sid,
					";rand=",
					DateTime.Now.Ticks
				});
				webRequest.Headers.Add("Cookie", text5);
				webRequest.Headers.Add("x-asc-sid", this.sid);
				webRequest.Headers.Add("x-asc-os-version", this.PF.GetWindowsVersionName());
				webRequest.Headers.Add("x-asc-sid-version", this.versionString);
				webRequest.Headers.Add("x-asc-device-name", this.GetMachineName());
				webRequest.Headers.Add("x-asc-device-maker", this.stringManufacturer);
				webRequest.Headers.Add("x-asc-device-model", this.stringProductName);
				// UseGZIP is set to true and not changed in this class, so each request asks for a
				// gzip-encoded reply.
				if (this.UseGZIP)
				{
					webRequest.Headers.Add("X-Omni-Resp-Encoding", "gzip");
				}
				if (isgroupaware)
				{
					string value = this.makeAuthorizeString();
					webRequest.Headers.Add("Authorization", value);
				}
				UTF8Encoding utf8Encoding = new UTF8Encoding();
				byte[] bytes = utf8Encoding.GetBytes(dataStr);
				// A GET has no body to send, so it gets no length and no request stream.
				if (bytes.Length > 0)
				{
					webRequest.ContentLength = (long)bytes.Length;
				}
				DateTime now = DateTime.Now;
				// Stream.Null absorbs the writes below for a GET, so the throttled and unthrottled
				// paths need no extra check.
				Stream requestStream = bytes.Length > 0 ? webRequest.GetRequestStream() : Stream.Null;
				// Speed values from 1 to 1999 turn on throttling; 0, negative, missing or larger
				// values send the body in one write.
				if (num > 0 && num < 2000)
				{
					if (this.ShowAllLog)
					{
						this.logger.debugLog("INFO", "speedUpload limit:" + num.ToString());
					}
					int num2 = num;
					// Writes 1024-byte slices with the last one shorter, so a 2500-byte body goes
					// out as 1024, 1024 and 452 bytes.
					for (int i = 0; i < bytes.Length; i += 1024)
					{
						if (bytes.Length - i < 1024)
						{
							requestStream.Write(bytes, i, bytes.Length - i);
						}
						else
						{
							requestStream.Write(bytes, i, 1024);
						}
						// Integer division: a limit of 100 waits 10 ms per slice, 300 waits 3 ms,
						// and anything above 1000 waits 0 ms.
						Thread.Sleep(1000 / num2);
					}
				}
				else
				{
					if (this.ShowAllLog)
					{
						this.logger.debugLog("INFO", "speedUpload no limit!");
					}
					requestStream.Write(bytes, 0, bytes.Length);
				}
				requestStream.Close();
				HttpWebResponse httpWebResponse = (HttpWebResponse)webRequest.GetResponse();
				string text6 = "";
				StringBuilder stringBuilder = new StringBuilder("");
				// Decoded only when the server marks the reply as gzip; a decoding failure leaves
				// the result "".
				if (httpWebResponse.ContentEncoding == "gzip")
				{
					StringBuilder stringBuilder2 = new StringBuilder();
					try
					{
						GZipStream gzipStream = new GZipStream(httpWebResponse.GetResponseStream(), CompressionMode.Decompress);
						byte[] array = new byte[256];
						using (StreamReader streamReader = new StreamReader(gzipStream, utf8Encoding))
						{
							text6 = streamReader.ReadToEnd();
						}
					}
					catch
					{
					}
					if (!string.IsNullOrEmpty(text6))
					{
						text2 = text6;
					}
				}
				else
				{
					using (StreamReader streamReader2 = new StreamReader(httpWebResponse.GetResponseStream(), utf8Encoding))
					{
						text2 = streamReader2.ReadToEnd();
					}
				}
				httpWebResponse.Close();
				DateTime now2 = DateTime.Now;
				// Seconds since 1970-01-01 measured on the local clock, together with the
				// round-trip time in milliseconds.
				long lastCommandTime = Convert.ToInt64((now2 - this.unix_start_time).TotalSeconds);
				long lastCommandPing = (long)(now2 - now).TotalMilliseconds;
				string rUrl2 = rUrl;
				// Size counts string characters of request and reply, not encoded bytes.
				long lastCommandSize = (long)(dataStr.Length + text2.Length);
				this.inlastCommand.setLastCommandData(rUrl2, lastCommandTime, lastCommandPing, lastCommandSize);
				try
				{
					// LCTWS is cleared after a successful exchange and set to "1" after a network
					// failure.
					this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"), RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue("LCTWS", "");
				}
				catch
				{
				}
			}
			catch (WebException ex)
			{
				// A network failure marks the relay as failed, sets LCTWS and, on HTTP 403,
				// notifies inAAA before returning status 999.
				this.SURL1.inwebRelayURL_lastConnFail = true;
				try
				{
					this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"), RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue("LCTWS", "1");
				}
				catch
				{
				}
				this.logger.debugLog("ERROR", string.Concat(new string[]
				{
					"postData WebException error, url = ",
					rUrl,
					", error message = ",
					ex.Message,
					", stack trace = ",
					ex.StackTrace
				}));
				try
				{
					if (ex.Status == WebExceptionStatus.ProtocolError && ex.Response != null)
					{
						HttpWebResponse httpWebResponse2 = (HttpWebResponse)ex.Response;
						if (httpWebResponse2.StatusCode == HttpStatusCode.Forbidden)
						{
							this.CallApiStatus2OP();
						}
					}
				}
				catch
				{
				}
				return "<status>999</status>";
			}
			catch (Exception ex2)
			{
				this.logger.debugLog("ERROR", string.Concat(new string[]
				{
					"postData Exception error, url = ",
					rUrl,
					", error message = ",
					ex2.Message,
					", stack trace = ",
					ex2.StackTrace
				}));
				return "<status>999</status>";
			}
			return text2;
		}

		/// <summary>
		/// Throws FileNotFoundException when the file no longer exists; callers rely on their own
		/// catch blocks for that case.
		/// </summary>
		private long getFileSize(string path)
		{
			return new FileInfo(path).Length;
		}

		/// <summary>
		/// Writes one named value under {userID}\File\{key} in the product's registry area; the
		/// empty and non-empty branches store the same value.
		/// </summary>
		private void updateOnProcessingFileValue(string key, string name, string value)
		{
			RegistryKey registryKey = this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath(string.Concat(new string[]
			{
				"Software\\OBSAZA\\OmniStore\\YoStore\\",
				this.userID,
				"\\File\\",
				key
			})));
			if (value == "")
			{
				registryKey.SetValue(name, "");
			}
			else
			{
				registryKey.SetValue(name, value);
			}
			registryKey.Close();
			registryKey = null;
		}

		/// <summary>
		/// Writes under {userID}\BigPacker\Outbox\{key}; UploadBinaryFile calls it with the message
		/// ID as key, the file path as value name and the bytes sent as value.
		/// </summary>
		private void updateOnProcessingBigPackerValue(string key, string name, string value)
		{
			RegistryKey registryKey = this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath(string.Concat(new string[]
			{
				"Software\\OBSAZA\\OmniStore\\YoStore\\",
				this.userID,
				"\\BigPacker\\Outbox\\",
				key
			})));
			if (value == "")
			{
				registryKey.SetValue(name, "");
			}
			else
			{
				registryKey.SetValue(name, value);
			}
			registryKey.Close();
			registryKey = null;
		}

		/// <summary>
		/// Reads a stored transaction ID without creating keys; the entry name is the path with
		/// each backslash turned into "_", cut to 100 characters, followed by the hash, so
		/// "C:\d\a.txt" becomes "C:_d_a.txt" plus the 128-character hash. Any missing key or value
		/// gives "".
		/// </summary>
		private string getTransID(string filePath, string hashValue)
		{
			string text = "";
			filePath = filePath.Replace("\\", "_");
			if (filePath.Length > 100)
			{
				filePath = filePath.Substring(0, 100);
			}
			RegistryKey registryKey = Registry.CurrentUser.OpenSubKey(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\") + this.userID + "\\UploadTransaction\\");
			string result;
			if (registryKey == null)
			{
				result = "";
			}
			else
			{
				RegistryKey registryKey2 = registryKey.OpenSubKey(filePath + hashValue);
				if (registryKey2 == null)
				{
					result = "";
				}
				else
				{
					text = (string)registryKey2.GetValue("TransID");
					if (text == null)
					{
						result = "";
					}
					else
					{
						registryKey.Close();
						registryKey2.Close();
						registryKey = null;
						registryKey2 = null;
						result = text;
					}
				}
			}
			return result;
		}

		/// <summary>
		/// An empty transactionID deletes the entry for the path and hash; otherwise the entry is
		/// created or updated with TransID. Every error is swallowed, including deleting an entry
		/// that does not exist.
		/// </summary>
		private void setTransID(string filePath, string hashValue, string transactionID)
		{
			try
			{
				filePath = filePath.Replace("\\", "_");
				if (filePath.Length > 100)
				{
					filePath = filePath.Substring(0, 100);
				}
				RegistryKey registryKey = null;
				RegistryKey registryKey2 = null;
				if (transactionID == "")
				{
					registryKey = this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + this.userID + "\\UploadTransaction"));
					registryKey.DeleteSubKeyTree(filePath + hashValue);
				}
				else
				{
					registryKey = this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + this.userID + "\\UploadTransaction\\"));
					registryKey2 = registryKey.CreateSubKey(filePath + hashValue, RegistryKeyPermissionCheck.ReadWriteSubTree);
					registryKey2.SetValue("TransID", transactionID);
					// Time is written only when absent, so it keeps the moment the transaction was
					// first stored.
					if ((string)registryKey2.GetValue("Time") == null)
					{
						registryKey2.SetValue("Time", DateTime.Now);
					}
					registryKey2.Close();
					registryKey.Close();
					registryKey2 = null;
					registryKey = null;
				}
			}
			catch
			{
			}
		}

		/// <summary>
		/// Stores a statistics value under {userID}\Stat; UploadBinaryFile uses it for the measured
		/// upload rate.
		/// </summary>
		private void setBandWidth(string key, string value)
		{
			RegistryKey registryKey = this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + this.userID + "\\Stat"));
			registryKey.SetValue(key, value);
			registryKey.Close();
			registryKey = null;
		}

		/// <summary>
		/// POSTs the raw file bytes from offset to the end, without multipart framing, and returns
		/// the server's reply. It returns null if the original file disappears (checked every 100
		/// KiB), and "" if the user stops the operation, a write fails, any other error occurs, or
		/// the byte count reached differs from fileSize. While sending it throttles, records a
		/// bandwidth bucket and writes progress values to the registry after each block.
		/// </summary>
		public string UploadBinaryFile(string uploadfile, string url, long offset, long fileSize)
		{
			FileStream fileStream = null;
			Stream stream = null;
			string result;
			try
			{
				Uri requestUriString = new Uri(url);
				HttpWebRequest httpWebRequest = (HttpWebRequest)WebRequest.Create(requestUriString);
				if (this.inUserId != this.userID && !string.IsNullOrEmpty(this.inUserId))
				{
					string value = this.makeAuthorizeString();
					httpWebRequest.Headers.Add("Authorization", value);
				}
				string text = "Cookie=OMNISTORE_VER=1_0;";
				text = this.inlastCommand.AddLastCommandToHeader(text);
				text = string.Concat(new object[]
				{
					text,
					";c=0;v=",
					this.versionString,
					";BRIVETIX_MANU=",
					this.stringManufacturer,
					";BRIVETIX_PROD=",
					this.stringProductName,
					";OS_VER=",
					Convert.ToString(this.PF.GetWindowsVersion().Major),
					" ",
					Convert.ToString(this.PF.GetWindowsVersion().Minor),
					";sid=",
					this.sid,
					";rand=",
					DateTime.Now.Ticks
				});
				httpWebRequest.Headers.Add("Cookie", text);
				httpWebRequest.Headers.Add("x-asc-sid", this.sid);
				httpWebRequest.Headers.Add("x-asc-os-version", this.PF.GetWindowsVersionName());
				httpWebRequest.Headers.Add("x-asc-sid-version", this.versionString);
				httpWebRequest.Headers.Add("x-asc-device-name", this.GetMachineName());
				httpWebRequest.Headers.Add("x-asc-device-maker", this.stringManufacturer);
				httpWebRequest.Headers.Add("x-asc-device-model", this.stringProductName);
				httpWebRequest.Method = "POST";
				httpWebRequest.Timeout = -1;
				// Proxy choice follows AddProxy, so a registry read failure sends the request
				// directly.
				this.AddProxy(ref httpWebRequest);
				int num = 0;
				RegistryKey registryKey = this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"));
				try
				{
					num = Convert.ToInt32((string)registryKey.GetValue("UploadSpeedInKbps"));
				}
				catch
				{
				}
				fileStream = new FileStream(uploadfile, FileMode.Open, FileAccess.Read);
				long num2 = fileStream.Length;
				// Only the remaining bytes are announced: a 1000-byte file resumed at offset 600
				// declares 400.
				httpWebRequest.ContentLength = num2 - offset;
				// Without write buffering the bytes go out as they are written, so the declared
				// length must be matched exactly.
				httpWebRequest.AllowWriteStreamBuffering = false;
				stream = httpWebRequest.GetRequestStream();
				// The buffer is sized from the whole file length, not the remaining part, with a
				// 4096-byte ceiling.
				byte[] buffer = new byte[checked((uint)Math.Min(4096L, fileStream.Length))];
				int num3 = 0;
				int num4 = 0;
				long num5 = offset;
				long num6 = num5;
				// Reading starts at the server's offset, so bytes the server already holds are not
				// sent again.
				fileStream.Position = offset;
				int num7 = 0;
				DateTime now = DateTime.Now;
				DateTime dateTime = DateTime.Now;
				if (this.ShowAllLog)
				{
					if (num > 0 && num < 2000)
					{
						this.logger.debugLog("INFO", "speedUpload limit:" + num.ToString());
					}
					else
					{
						this.logger.debugLog("INFO", "speedUpload no limit!");
					}
				}
				while ((num3 = fileStream.Read(buffer, 0, buffer.Length)) != 0)
				{
					try
					{
						num5 += (long)num3;
						// Every 100 KiB the original file is checked for existence and the speed
						// limit is re-read, so a changed setting takes effect during the transfer.
						if (num5 - num6 > 102400L)
						{
							num6 = num5;
							if (!File.Exists(this.originalFilePath))
							{
								fileStream.Close();
								fileStream.Dispose();
								fileStream = null;
								return null;
							}
							try
							{
								num = Convert.ToInt32((string)registryKey.GetValue("UploadSpeedInKbps"));
							}
							catch
							{
								num = 0;
							}
						}
						if (num > 0 && num < 2000)
						{
							// Sleeps per block in integer milliseconds: a limit of 100 waits 40 ms
							// per 4096-byte block and 512 waits 8 ms.
							Thread.Sleep(4096 / num);
						}
						try
						{
							stream.Write(buffer, 0, num3);
							num7 += num3;
							// Runs once per 20 blocks of the current size, which is every 81920
							// bytes with full 4096-byte blocks.
							if (num7 >= num3 * 20)
							{
								DateTime now2 = DateTime.Now;
								// Kilobits in 20 blocks divided by the seconds since the last
								// sample: 4096*20*8/1024 = 640 kbit in 0.5 s gives 1280, stored as
								// 1024. Results above 1024 become 1024, below 256 become 256, and
								// all others, 1024 included, become 512.
								float num8 = (float)(num3 * 20 * 8 / 1024) / ((float)(now2 - dateTime).TotalMilliseconds / 1000f);
								if (num8 > 1024f)
								{
									num8 = 1024f;
								}
								else if (num8 < 256f)
								{
									num8 = 256f;
								}
								else
								{
									num8 = 512f;
								}
								// Stored as "rate|ticks" so readers can tell how recent the sample
								// is.
								this.setBandWidth("UploadBps", Convert.ToString((long)num8) + "|" + DateTime.Now.Ticks);
								dateTime = DateTime.Now;
								num7 = 0;
								// Checked only at these sampling points; a stop closes both
								// streams and returns "" without a server reply.
								if (this.isStopOpNow(this.isBackup))
								{
									if (stream != null)
									{
										stream.Close();
										stream.Dispose();
										stream = null;
									}
									if (fileStream != null)
									{
										fileStream.Close();
										fileStream.Dispose();
										fileStream = null;
									}
									return "";
								}
								if (!File.Exists(this.originalFilePath))
								{
									if (stream != null)
									{
										stream.Close();
										stream.Dispose();
										stream = null;
									}
									if (fileStream != null)
									{
										fileStream.Close();
										fileStream.Dispose();
										fileStream = null;
									}
									return "";
								}
							}
						}
						catch
						{
							if (stream != null)
							{
								stream.Close();
								stream.Dispose();
								stream = null;
							}
							if (fileStream != null)
							{
								fileStream.Close();
								fileStream.Dispose();
								fileStream = null;
							}
							return "";
						}
						// num5 started at the offset, so this is whole-file progress: 50000 of
						// 200000 bytes gives 25.
						num4 = Convert.ToInt32(num5 * 100L / fileStream.Length);
						registryKey.SetValue("SystemTrayStatus", string.Concat(new object[]
						{
							DateTime.Now.Year,
							"/",
							DateTime.Now.Month,
							"/",
							DateTime.Now.Day,
							" ",
							DateTime.Now.Hour,
							":",
							DateTime.Now.Minute,
							":",
							DateTime.Now.Second
						}));
						this.updateOnProcessingFileValue("OnProcessingUploadFile", "ProcessedSize", num5.ToString());
						this.updateOnProcessingFileValue("OnProcessingUploadFile", "FilePath", this.originalFilePath);
						this.updateOnProcessingFileValue("OnProcessingUploadFile", "FileSize", this.getFileSize(this.originalFilePath).ToString());
						string text2 = this.fileName;
						if (text2.Length > 30)
						{
							text2 = text2.Substring(0, 30) + "...";
						}
						this.setToolTip(text2 + " " + Convert.ToString(num4) + "%");
						// Progress also goes to the backup key or, for files under the main sync
						// folder, to the sync key with Direction UPLOAD; otherwise it is checked
						// against the special folders.
						if (this.isBackup)
						{
							this.updateOnProcessingFileValue("OnProcessingBackupFile", "ProcessedSize", num5.ToString());
							this.updateOnProcessingFileValue("OnProcessingBackupFile", "FilePath", this.originalFilePath);
							this.updateOnProcessingFileValue("OnProcessingBackupFile", "FileSize", this.getFileSize(this.originalFilePath).ToString());
						}
						else if (this.originalFilePath.ToLower().StartsWith(this.mainSyncFolderPath.ToLower()))
						{
							this.updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "ProcessedSize", num5.ToString());
							this.updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "Direction", "UPLOAD");
							this.updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "FilePath", this.originalFilePath);
							this.updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "FileSize", this.getFileSize(this.originalFilePath).ToString());
						}
						else
						{
							// Only the first entry displayed as BIGPACKER is examined, and only
							// files below its local path whose path contains BigPackerData get an
							// outbox progress value.
							for (int i = 0; i < this.specialFolderListCount; i++)
							{
								if (this.specialFolderDisplayList[i] == "BIGPACKER")
								{
									if (this.originalFilePath.ToLower().StartsWith(this.specialFolderLocalPathList[i].ToLower()) && this.originalFilePath.Contains("BigPackerData"))
									{
										this.updateOnProcessingBigPackerValue(this.findBigPackerMessageIDFromPath(this.originalFilePath, this.specialFolderLocalPathList[i]), this.originalFilePath, num5.ToString());
									}
									break;
								}
							}
						}
					}
					catch (Exception ex)
					{
						this.logger.debugLog("ERROR", "UploadBinaryFile while Error!" + ex.Message);
					}
				}
				if (stream != null)
				{
					stream.Close();
					stream.Dispose();
					stream = null;
				}
				this.setToolTip("");
				// Compares the absolute position reached with the size the caller measured before
				// sending, so a file that changed size meanwhile returns "".
				if (num5 != fileSize)
				{
					if (stream != null)
					{
						stream.Close();
						stream.Dispose();
						stream = null;
					}
					if (fileStream != null)
					{
						fileStream.Close();
						fileStream.Dispose();
						fileStream = null;
					}
					result = "";
				}
				else
				{
					HttpWebResponse httpWebResponse = (HttpWebResponse)httpWebRequest.GetResponse();
					Stream stream2 = httpWebResponse.GetResponseStream();
					StreamReader streamReader = new StreamReader(stream2);
					DateTime now3 = DateTime.Now;
					long lastCommandTime = Convert.ToInt64((now3 - this.unix_start_time).TotalSeconds);
					long lastCommandPing = (long)(now3 - now).TotalMilliseconds;
					string rUrl = url;
					// Size records only the bytes sent by this call, not the whole file.
					long lastCommandSize = num5 - offset;
					this.inlastCommand.setLastCommandData(rUrl, lastCommandTime, lastCommandPing, lastCommandSize);
					num4 = 100;
					if (stream != null)
					{
						stream.Close();
						stream.Dispose();
						stream = null;
					}
					if (fileStream != null)
					{
						fileStream.Close();
						fileStream.Dispose();
						fileStream = null;
					}
					registryKey.Close();
					registryKey = null;
					try
					{
						this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"), RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue("LCTWS", "");
					}
					catch
					{
					}
					// The reply is read after the streams and registry key are closed and LCTWS is
					// cleared.
					result = streamReader.ReadToEnd();
				}
			}
			catch (WebException ex2)
			{
				// A network failure marks the relay as failed and sets LCTWS to "1" before
				// returning "".
				this.SURL1.inwebRelayURL_lastConnFail = true;
				try
				{
					this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"), RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue("LCTWS", "1");
				}
				catch
				{
				}
				this.logger.debugLog("ERROR", "UploadBinaryFile Error!" + ex2.Message);
				if (stream != null)
				{
					stream.Close();
					stream.Dispose();
					stream = null;
				}
				if (fileStream != null)
				{
					fileStream.Close();
					fileStream.Dispose();
					fileStream = null;
				}
				result = "";
			}
			catch (Exception ex3)
			{
				this.logger.debugLog("ERROR", "UploadBinaryFile Error!" + ex3.Message);
				if (stream != null)
				{
					stream.Close();
					stream.Dispose();
					stream = null;
				}
				if (fileStream != null)
				{
					fileStream.Close();
					fileStream.Dispose();
					fileStream = null;
				}
				// Unlike the network-failure path, other errors also set progressValue to 100.
				this.progressValue = 100;
				result = "";
			}
			return result;
		}

		/// <summary>
		/// Returns the AWSEnable value, or null when it is absent; isStopOpNow treats "0" as a stop
		/// for every upload.
		/// </summary>
		private string getBackupEnable()
		{
			RegistryKey registryKey = this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + this.userID + "\\BackupSetting"));
			string text = (string)registryKey.GetValue("AWSEnable");
			registryKey.Close();
			registryKey = null;
			return text;
		}

		/// <summary>
		/// Writes the Smsg value; UploadBinaryFile puts the shortened file name and percentage here
		/// and clears it when sending ends.
		/// </summary>
		private void setToolTip(string msg)
		{
			RegistryKey registryKey = this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"));
			registryKey.SetValue("Smsg", msg);
			registryKey.Close();
			registryKey = null;
		}

		/// <summary>
		/// True only when BackupEnable is exactly "1"; a missing value or any error gives false.
		/// </summary>
		private bool getRealBackEnable()
		{
			bool result = false;
			try
			{
				RegistryKey registryKey = this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + this.userID + "\\BackupSetting"));
				string text = (string)registryKey.GetValue("BackupEnable");
				if (text != null && text == "1")
				{
					result = true;
				}
				registryKey.Close();
				registryKey = null;
			}
			catch
			{
			}
			return result;
		}

		/// <summary>
		/// True only when DisableSync is exactly "1"; errors and missing values give false.
		/// </summary>
		private bool getDisableSync()
		{
			string str = "";
			try
			{
				RegistryKey registryKey = this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + this.userID + "\\BackupSetting"));
				str = (string)registryKey.GetValue("DisableSync");
				registryKey.Close();
				registryKey = null;
			}
			catch
			{
			}
			bool result;
			if (str == "1")
			{
				result = true;
			}
			else
			{
				result = false;
			}
			return result;
		}

		/// <summary>
		/// Decides whether a running upload must stop: AWSEnable "0" stops everything, a backup
		/// stops when backup is not enabled or the schedule window is closed, and a sync upload
		/// stops when DisableSync is "1". Any exception gives false, so the upload continues.
		/// </summary>
		private bool isStopOpNow(bool isBackup)
		{
			bool result;
			try
			{
				if (this.getBackupEnable() == "0")
				{
					result = true;
				}
				else if (isBackup)
				{
					result = !this.getRealBackEnable() || this.checkIfNeedDropBackupBecauseofScheduleStopTime();
				}
				else
				{
					result = this.getDisableSync();
				}
			}
			catch
			{
				result = false;
			}
			return result;
		}

		/// <summary>
		/// Applies the backup schedule only when DisableBackupAutomation is "1"; otherwise it never
		/// asks to stop. Days are numbered Monday 1 to Sunday 7, and times are compared as
		/// zero-padded "HH:mm" strings, so string order matches clock order.
		/// </summary>
		private bool checkIfNeedDropBackupBecauseofScheduleStopTime()
		{
			if (this.getAutomation("DisableBackupAutomation") == "1")
			{
				RegistryKey registryKey = this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath(string.Concat(new string[]
				{
					"Software\\OBSAZA\\OmniStore\\YoStore\\",
					this.userID,
					"\\BackupSetting"
				})));
				string text;
				string text2;
				string text3;
				try
				{
					text = (string)registryKey.GetValue("BackupDay");
					text2 = (string)registryKey.GetValue("BackupStartTime");
					text3 = (string)registryKey.GetValue("BackupStopTime");
				}
				catch
				{
					// Unreadable settings fall back to every day, 00:00 to 23:59, which allows the
					// whole day.
					text = "1,2,3,4,5,6,7";
					text2 = "00:00";
					text3 = "23:59";
				}
				registryKey.Close();
				registryKey = null;
				if (text == null)
				{
					text = "1,2,3,4,5,6,7";
				}
				if (text2 == null)
				{
					text2 = "00:00";
				}
				if (text3 == null)
				{
					text3 = "23:59";
				}
				string text4 = Convert.ToString((int)DateTime.Now.DayOfWeek);
				if (text4 == "0")
				{
					text4 = "7";
				}
				string text5 = string.Format("{0:00}", DateTime.Now.Hour) + ":" + string.Format("{0:00}", DateTime.Now.Minute);
				bool result;
				// Equal start and stop means the listed days are open all day; the day list is
				// matched with Contains on the raw string.
				if (text2 == text3)
				{
					result = !text.Contains(text4);
				}
				else if (string.Compare(text3, text2) >= 0)
				{
					if (text.Contains(text4))
					{
						if (string.Compare(text5, text2) >= 0 && string.Compare(text5, text3) <= 0)
						{
							result = false;
						}
						else
						{
							result = true;
						}
					}
					else
					{
						result = true;
					}
				}
				else if (string.Compare(text5, text2) >= 0)
				{
					if (text.Contains(text4))
					{
						result = false;
					}
					else
					{
						result = true;
					}
				}
				else if (string.Compare(text5, text3) <= 0)
				{
					int value = Convert.ToInt16(text4) - 1;
					if (value == 0)
					{
						value = 7;
					}
					if (text.Contains(Convert.ToString(value)))
					{
						result = false;
					}
					else
					{
						result = true;
					}
				}
				else
				{
					// Between the stop and start of an overnight window the backup stops.
					result = true;
				}
				return result;
			}
			return false;
		}

		/// <summary>
		/// Earlier form of the schedule check: it only handles a same-day window on a listed day,
		/// so an overnight range or equal start and stop times leave at most that one minute open.
		/// </summary>
		private bool checkIfNeedDropBackupBecauseofScheduleStopTimeOld()
		{
			if (this.getAutomation("DisableBackupAutomation") == "1")
			{
				RegistryKey registryKey = this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath(string.Concat(new string[]
				{
					"Software\\OBSAZA\\OmniStore\\YoStore\\",
					this.userID,
					"\\BackupSetting"
				})));
				string text;
				string text2;
				string text3;
				try
				{
					text = (string)registryKey.GetValue("BackupDay");
					text2 = (string)registryKey.GetValue("BackupStartTime");
					text3 = (string)registryKey.GetValue("BackupStopTime");
				}
				catch
				{
					text = "1,2,3,4,5,6,7";
					text2 = "00:00";
					text3 = "23:59";
				}
				if (text == null)
				{
					text = "1,2,3,4,5,6,7";
				}
				if (text2 == null)
				{
					text2 = "00:00";
				}
				if (text3 == null)
				{
					text3 = "23:59";
				}
				registryKey.Close();
				registryKey = null;
				string text4 = Convert.ToString((int)DateTime.Now.DayOfWeek);
				if (text4 == "0")
				{
					text4 = "7";
				}
				string text5 = string.Format("{0:00}", DateTime.Now.Hour) + ":" + string.Format("{0:00}", DateTime.Now.Minute);
				bool result;
				if (text.Contains(Convert.ToString(text4)))
				{
					if (string.Compare(text5, text2) >= 0 && string.Compare(text5, text3) <= 0)
					{
						result = false;
					}
					else
					{
						result = true;
					}
				}
				else
				{
					result = true;
				}
				return result;
			}
			return false;
		}

		/// <summary>
		/// Reads one named value under {userID}\BackupSetting; an absent value gives null.
		/// </summary>
		private string getAutomation(string type)
		{
			RegistryKey registryKey = this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore\\" + this.userID + "\\BackupSetting"));
			string text = (string)registryKey.GetValue(type);
			registryKey.Close();
			registryKey = null;
			return text;
		}

		/// <summary>
		/// Walks up at most 100 parent folders until a parent equals bigPackerPath exactly and
		/// returns that child folder's name: for "D:\bp\msg42\BigPackerData\f.bin" with "D:\bp" the
		/// checks fail twice, then succeed and return "msg42". A bigPackerPath with a trailing
		/// separator or different casing never matches and gives "".
		/// </summary>
		public string findBigPackerMessageIDFromPath(string path, string bigPackerPath)
		{
			for (int i = 0; i < 100; i++)
			{
				if (Path.GetDirectoryName(path) == bigPackerPath)
				{
					return Path.GetFileName(path);
				}
				path = Path.GetDirectoryName(path);
			}
			return "";
		}

		/// <summary>
		/// Older multipart upload that sends the file under this.fileName, not a name argument, and
		/// uses the caller's CookieContainer instead of the custom headers. It returns the response
		/// body, or null on any failure or when the original file disappears during sending;
		/// failures also set progressValue to 100.
		/// </summary>
		public string UploadFileEx(string uploadfile, string url, string fileFormName, string contenttype, NameValueCollection querystring, CookieContainer cookies)
		{
			string result;
			try
			{
				if (fileFormName == null || fileFormName.Length == 0)
				{
					fileFormName = "file";
				}
				if (contenttype == null || contenttype.Length == 0)
				{
					contenttype = "application/octet-stream";
				}
				string text = "?";
				if (querystring != null)
				{
					foreach (string text2 in querystring.Keys)
					{
						text = text + text2 + "=" + querystring.Get(text2) + "&";
					}
				}
				Uri address = new Uri(url);
				string text3 = "----------" + DateTime.Now.Ticks.ToString("x");
				HttpWebRequest httpWebRequest = (HttpWebRequest)WebRequest.Create(address);
				httpWebRequest.CookieContainer = cookies;
				httpWebRequest.ContentType = "multipart/form-data; boundary=" + text3;
				httpWebRequest.Method = "POST";
				httpWebRequest.Timeout = -1;
				int num = 0;
				string text4 = "";
				string userName = "";
				string password = "";
				string text5 = "";
				string text6 = "";
				string domain = "";
				// Proxy rules as in UploadFileEx1, except that an unreadable key defaults to a
				// direct connection.
				RegistryKey registryKey = this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"));
				try
				{
					num = Convert.ToInt32((string)registryKey.GetValue("UploadSpeedInKbps"));
					text4 = (string)registryKey.GetValue("UseProxy");
					userName = (string)registryKey.GetValue("ProxyUID");
					password = (string)registryKey.GetValue("ProxyPassword");
					text5 = (string)registryKey.GetValue("ProxyUrl");
					text6 = (string)registryKey.GetValue("ProxyPort");
				}
				catch
				{
					num = 0;
					text4 = "N";
					userName = "";
					password = "";
					text5 = "";
					text6 = "";
				}
				if (text4 == "Y")
				{
					ServicePointManager.Expect100Continue = false;
					string address2 = "http://" + text5 + ":" + text6 + "/";
					this.proxy = new WebProxy(address2);
					if (userName.Length > 0)
					{
						NetworkCredential networkCredential = new NetworkCredential(userName, password);
						if (domain.Length > 0)
						{
							networkCredential.Domain = domain;
						}
						this.proxy.Credentials = networkCredential;
					}
					httpWebRequest.Proxy = this.proxy;
				}
				else if (text4 == "A")
				{
					httpWebRequest.Proxy = WebRequest.DefaultWebProxy;
				}
				else
				{
					httpWebRequest.Proxy = null;
				}
				StringBuilder stringBuilder = new StringBuilder();
				if (querystring != null)
				{
					foreach (string text7 in querystring.Keys)
					{
						stringBuilder.Append("--");
						stringBuilder.Append(text3);
						stringBuilder.Append("\r\n");
						stringBuilder.Append("Content-Disposition: form-data; name=\"");
						stringBuilder.Append(text7);
						stringBuilder.Append("\"");
						stringBuilder.Append("\r\n\r\n");
						stringBuilder.Append(querystring.Get(text7));
						stringBuilder.Append("\r\n");
					}
				}
				stringBuilder.Append("--");
				stringBuilder.Append(text3);
				stringBuilder.Append("\r\n");
				stringBuilder.Append("Content-Disposition: form-data; name=\"");
				stringBuilder.Append(fileFormName);
				stringBuilder.Append("\"; filename=\"");
				stringBuilder.Append(this.fileName);
				stringBuilder.Append("\"");
				stringBuilder.Append("\r\n");
				stringBuilder.Append("Content-Type: ");
				stringBuilder.Append(contenttype);
				stringBuilder.Append("\r\n");
				stringBuilder.Append("\r\n");
				string s = stringBuilder.ToString();
				byte[] bytes = Encoding.UTF8.GetBytes(s);
				byte[] bytes2 = Encoding.ASCII.GetBytes("\r\n--" + text3 + "\r\n");
				FileStream fileStream = new FileStream(uploadfile, FileMode.Open, FileAccess.Read);
				long num2 = (long)bytes.Length + fileStream.Length + (long)bytes2.Length;
				httpWebRequest.ContentLength = num2;
				Stream requestStream = httpWebRequest.GetRequestStream();
				requestStream.Write(bytes, 0, bytes.Length);
				// Same buffer rule as UploadFileEx1: at most 4096 bytes, zero for an empty file.
				byte[] buffer = new byte[checked((uint)Math.Min(4096L, fileStream.Length))];
				int num3 = 0;
				int num4 = 0;
				int num5 = 0;
				int num6 = 0;
				while ((num3 = fileStream.Read(buffer, 0, buffer.Length)) != 0)
				{
					num5 += num3;
					// Every 100 KiB the original file is checked; if it is gone the upload ends
					// with null.
					if (num5 - num6 > 102400)
					{
						num6 = num5;
						if (!File.Exists(this.originalFilePath))
						{
							return null;
						}
					}
					requestStream.Write(buffer, 0, num3);
					// Percent of the file sent, in integer math; it is only kept locally.
					num4 = num5 * 100 / (int)fileStream.Length;
					registryKey.SetValue("SystemTrayStatus", string.Concat(new object[]
					{
						DateTime.Now.Year,
						"/",
						DateTime.Now.Month,
						"/",
						DateTime.Now.Day,
						" ",
						DateTime.Now.Hour,
						":",
						DateTime.Now.Minute,
						":",
						DateTime.Now.Second
					}));
					this.updateOnProcessingFileValue("OnProcessingUploadFile", "ProcessedSize", num5.ToString());
					// Progress goes to the backup key for backups and otherwise to the sync key,
					// without checking the sync folder prefix.
					if (this.isBackup)
					{
						this.updateOnProcessingFileValue("OnProcessingBackupFile", "ProcessedSize", num5.ToString());
					}
					else
					{
						this.updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "ProcessedSize", num5.ToString());
					}
				}
				requestStream.Write(bytes2, 0, bytes2.Length);
				WebResponse response = httpWebRequest.GetResponse();
				Stream responseStream = response.GetResponseStream();
				StreamReader streamReader = new StreamReader(responseStream);
				num4 = 100;
				fileStream.Close();
				registryKey.Close();
				registryKey = null;
				try
				{
					this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"), RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue("LCTWS", "");
				}
				catch
				{
				}
				result = streamReader.ReadToEnd();
			}
			catch (WebException ex)
			{
				// Network failures are logged, mark the relay as failed and set LCTWS to "1".
				this.logger.debugLog("ERROR", "WebUpload UploadFileEx error, message = " + ex.Message + ", stack trace = " + ex.StackTrace);
				this.SURL1.inwebRelayURL_lastConnFail = true;
				try
				{
					this.Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath("Software\\OBSAZA\\OmniStore\\YoStore"), RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue("LCTWS", "1");
				}
				catch
				{
				}
				this.progressValue = 100;
				result = null;
			}
			catch
			{
				this.progressValue = 100;
				result = null;
			}
			return result;
		}

		private LogHandler logger;

		/// <summary>
		/// Base addresses for the webrelay and info relay endpoints; every network failure in this
		/// class sets inwebRelayURL_lastConnFail to true.
		/// </summary>
		public Yostore.ServerURL SURL1;

		/// <summary>
		/// Receives timing data after postData and UploadBinaryFile and contributes it to the
		/// cookie of later requests.
		/// </summary>
		public Yostore.LastCommandOP inlastCommand;

		/// <summary>
		/// Created on first use by RegistryDecode.
		/// </summary>
		private SimpleEncrypt enc = null;

		/// <summary>
		/// The proxy built most recently from registry settings; each request rebuilds it.
		/// </summary>
		private WebProxy proxy;

		/// <summary>
		/// Used as the multipart filename, in the shortened tray message, in logs and as the name
		/// searched for by propfind.
		/// </summary>
		public string fileName = "";

		/// <summary>
		/// Sent as pa; getCurrentFileID also needs it to parse as a number of at least -20.
		/// </summary>
		public string parentFolderID = "";

		/// <summary>
		/// Set to 100 when UploadBinaryFile or UploadFileEx fails with an unexpected error.
		/// </summary>
		public int progressValue = 0;

		public string attributeString = "";

		/// <summary>
		/// "" or "system.new" mean a new file; uploadAFile may replace it with the ID found after
		/// status 214.
		/// </summary>
		public string fileID = "";

		/// <summary>
		/// File that is read, hashed and sent.
		/// </summary>
		public string filePath = "";

		/// <summary>
		/// Path used for transaction entries, existence checks during sending and progress display,
		/// while the bytes come from filePath.
		/// </summary>
		public string originalFilePath = "";

		public string userID = "";

		/// <summary>
		/// When non-empty and different from userID, requests are made in group-aware form for that
		/// user.
		/// </summary>
		public string inUserId = "";

		/// <summary>
		/// Sent as na in the init request after URL encoding.
		/// </summary>
		public string base64FileName = "";

		public string sid = "";

		/// <summary>
		/// Key for the HMAC signature in makeAuthorizeString, and the raw Authorization value in
		/// UploadFileEx1.
		/// </summary>
		public string stringProgKey = "";

		public string versionString = "";

		public string stringManufacturer = "";

		public string stringProductName = "";

		public bool isBackup = false;

		/// <summary>
		/// Prefix, compared without regard to case, that decides whether progress also goes to the
		/// main sync folder key.
		/// </summary>
		public string mainSyncFolderPath = "";

		public bool isFileDedup = false;

		/// <summary>
		/// The four special-folder arrays are read in parallel up to specialFolderListCount, with
		/// room for 100 entries.
		/// </summary>
		public string[] specialFolderLastChangeSeq = new string[100];

		public string[] specialFolderIDList = new string[100];

		public string[] specialFolderDisplayList = new string[100];

		public string[] specialFolderLocalPathList = new string[100];

		public int specialFolderListCount = 0;

		/// <summary>
		/// Epoch used for the last-command time; the subtraction uses local DateTime.Now.
		/// </summary>
		private DateTime unix_start_time = new DateTime(1970, 1, 1);

		/// <summary>
		/// Adds ir=1 to the init request only, and only when the upload is not group-aware.
		/// </summary>
		public bool isLostFile = false;

		public string strWorkID = "";

		public string strProductFullName = "";

		public string strPanelAPFileName = "";

		/// <summary>
		/// When non-empty, registry paths are moved under a subkey with this name by
		/// GetRealProductCurrentUserRegPath.
		/// </summary>
		public string strProductName = "";

		public bool PrivateOpenIDLogin = false;

		public bool PrivateSAMLLogin = false;

		public Yostore.AAA inAAA = null;

		private PublicFunction PF = null;

		private string PCID2 = "";

		/// <summary>
		/// Enables detailed upload logging; postData sets it when DebugShowAll is "1".
		/// </summary>
		public bool ShowAllLog = false;

		/// <summary>
		/// Lowercase hex SHA-512 of the file, or "" in the FIPS fallback; also part of the
		/// transaction entry name.
		/// </summary>
		public string hashValue = "";

		private bool UseGZIP = true;

		/// <summary>
		/// Accepts a certificate only when problem is 0, so any reported problem rejects it.
		/// </summary>
		internal class TrustAllCertificatePolicy : ICertificatePolicy
		{
			public TrustAllCertificatePolicy()
			{
			}

			public bool CheckValidationResult(ServicePoint sp, X509Certificate cert, WebRequest req, int problem)
			{
				return problem == 0;
			}
		}
	}
}
