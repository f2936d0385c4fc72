/*
 * Talks to the cloud service for a BulkProcess and keeps per-user state under the current-user
 * registry. getAccountInfo reads quota and upload-extension rules into fields; deleteFolderFile
 * and MoveFolderFile post XML requests and treat a "<status>0</status>" reply as success. The
 * small helpers read and write values under keys built from userID through Reg_GetCurrentUser and
 * GetRealProductCurrentUserRegPath, with counters kept as decimal strings and raised by read, add
 * and write. downloadFileFromWeb streams a URL into a local file, resuming from an offset if
 * asked, with proxy settings from the registry and progress shown by tooltip and registry.
 * Download transaction IDs are keyed by a flattened, truncated path plus a hash.
 */
using log4net.Core;
using Microsoft.VisualBasic;
using Microsoft.Win32;
using System;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;	
using System.Threading;
using System.Net;
using System.Net.Security;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Web;
using System.Windows.Forms;
using System.Xml;
using Obsaza.Utility;
using System.Security.AccessControl;

namespace RalvoRio.Yostore
{
	partial class BulkProcess
	{
		/// <summary>
		/// Fills usedQuota, packageQuota and the upload-extension fields from the server. It needs
		/// tokenString and userID already set. A non-zero status logs and returns without touching
		/// any field. Any parse error clears tokenString, so later calls that check for an empty
		/// token, such as deleteFolderFile and MoveFolderFile, skip their server work.
		/// </summary>
		public void getAccountInfo()
		{
			string sendData;
			string returnData;
			XmlDocument rxml = new XmlDocument();
			// A null resolver keeps LoadXml from fetching external DTDs or entities named in the
			// server reply.
			rxml.XmlResolver = null;
			try
			{
				sendData = "<getinfo>";
				sendData = sendData + "<token>" + tokenString + "</token>";
				sendData = sendData + "<userid>" + userID + "</userid>";
				// The date is local time in yyyy/MM/dd form.
				sendData = sendData + "<time>" + DateTime.Now.ToString("yyyy/MM/dd") + "</time>";
				sendData = sendData + "</getinfo>";
				returnData = postData(SURL1.ServiceGatewayURL + "/member/getinfo/", sendData, true);

				rxml.LoadXml(returnData);

				XmlNodeList SelectStatus1;
				XmlNodeList SelectStatus;
				string retStatus;
				SelectStatus = rxml.SelectNodes("getinfo");

				// If the reply has no getinfo root or no status child, this throws; the outer
				// catch logs it and clears the token.
				retStatus = SelectStatus.Item(0).SelectSingleNode("status").InnerText;
				if (retStatus != "0")
				{
					logger.debugLog("ERROR", "BulkProcess getAccountInfo: Server return " + retStatus);
					return;
				}

				// 流量
				SelectStatus1 = SelectStatus.Item(0).SelectNodes("package");

				// Convert.ToInt32 throws on text that is not a whole number or is outside int
				// range. That exception lands in the outer catch, which also clears the token.
				usedQuota = Convert.ToInt32(SelectStatus.Item(0).SelectNodes("usedcapacity").Item(0).InnerText);
				packageQuota = Convert.ToInt32(SelectStatus1.Item(0).SelectNodes("capacity").Item(0).InnerText);

				// 檢查副檔名設定
				try
				{
					// Has its own catch so that a missing featurelist or attribute does not undo
					// the quota values already set above. That catch still clears the token.
					XmlNodeList XMLFeatureList = SelectStatus1.Item(0).SelectNodes("featurelist");

					XmlNodeList XMLFeatureList_Feature = XMLFeatureList.Item(0).SelectNodes("feature");

					foreach (XmlNode xn1 in XMLFeatureList_Feature)
					{
						// Only the first feature that is named UploadableFileExtension and has
						// enable="1" is used, and the break below ends the search. If no such
						// feature exists, the list fields and UploadableFileExtension_ON keep
						// whatever values they had before.
						if (xn1.Attributes.GetNamedItem("name").Value == "UploadableFileExtension" && xn1.Attributes.GetNamedItem("enable").Value == "1")
						{
							// Only the first property child is read, so one call sets either the
							// WhiteList or the BlackList, never both.
							XmlNode xn2 = xn1.SelectSingleNode("property");
							if (xn2.Attributes.GetNamedItem("name").Value == "WhiteList")
							{
								UploadableFileExtension_WhiteList = xn2.Attributes.GetNamedItem("value").Value;
								logger.debugLog("INFO", "BulkProcess getAccountInfo UploadableFileExtension_WhiteList:" + UploadableFileExtension_WhiteList);
							}
							else if (xn2.Attributes.GetNamedItem("name").Value == "BlackList")
							{
								UploadableFileExtension_BlackList = xn2.Attributes.GetNamedItem("value").Value;
								logger.debugLog("INFO", "BulkProcess getAccountInfo UploadableFileExtension_BlackList:" + UploadableFileExtension_BlackList);
							}
							// Lists are not cleared before parsing, so a list stored by an earlier
							// call also counts toward turning the flag on.
							UploadableFileExtension_ON = (!string.IsNullOrEmpty(UploadableFileExtension_WhiteList) || !string.IsNullOrEmpty(UploadableFileExtension_BlackList)) ? true : false;

							break;
						}
					}
				}
				catch (Exception ex)
				{
					logger.debugLog("ERROR", "BulkProcess getAccountInfo error 1, message = " + ex.Message + ", stack trace = " + ex.StackTrace);
					tokenString = "";
				}


				rxml = null;
			}
			catch (Exception ex)
			{
				logger.debugLog("ERROR", "BulkProcess getAccountInfo error 2, message = " + ex.Message + ", stack trace = " + ex.StackTrace);
				tokenString = "";
			}
		}

		/// <summary>
		/// Saves the login token under the ECAREME branch. Other values are encrypted with
		/// enc.StringEncrypt, but an empty token is stored as a plain empty string.
		/// </summary>
		private void setToken(string token)
		{
			Microsoft.Win32.RegistryKey theKey = Reg_GetCurrentUser(@GetRealProductCurrentUserRegPath(@"Software\ECAREME\OmniStore\YoStore\" + userID + @"\BackupSetting"));

			if (token == "")
				theKey.SetValue("Token", "");
			else
				theKey.SetValue("Token", enc.StringEncrypt(token));


			theKey.Close();
			theKey = null;
		}

		/// <summary>
		/// Writes one named value under the user's Stat key. A null or empty status is stored as
		/// "", because RegistryKey.SetValue rejects null. Any registry error is ignored.
		/// </summary>
		private void setStatus(string type, string status)
		{
			try
			{
				Microsoft.Win32.RegistryKey theKey = Reg_GetCurrentUser(@GetRealProductCurrentUserRegPath(@"Software\OBSAZA\OmniStore\YoStore\" + userID + @"\Stat"));


				if (string.IsNullOrEmpty(status) == true)
					theKey.SetValue(type, "");
				else
					theKey.SetValue(type, status);

				theKey.Close();
				theKey = null;
			}
			catch { }



		}

		/// <summary>
		/// Returns "" when the value is missing or any registry error occurs. The default passed to
		/// GetValue keeps ToString from running on null.
		/// </summary>
		private string getStatus(string type)
		{
			string val = "";
			try
			{
				Microsoft.Win32.RegistryKey theKey = Reg_GetCurrentUser(@GetRealProductCurrentUserRegPath(@"Software\OBSAZA\OmniStore\YoStore\" + userID + @"\Stat"));
				val = theKey.GetValue(type, "").ToString();
				theKey.Close();
			}
			catch { }
			return val;
		}

		/// <summary>
		/// Writes under the File subkey, while addOnProcessingFileValue adds under the Stat subkey.
		/// Errors are not caught here and reach the caller.
		/// </summary>
		private void updateOnProcessingFileValue(string key, string name, string value)
		{
			Microsoft.Win32.RegistryKey theKey = Reg_GetCurrentUser(@GetRealProductCurrentUserRegPath(@"Software\OBSAZA\OmniStore\YoStore\" + userID + @"\File\" + key));

			if (value == "")
				theKey.SetValue(name, "");
			else
				theKey.SetValue(name, value);

			theKey.Close();
			theKey = null;

		}

		/// <summary>
		/// Returns "" when userID is empty and null when the value is missing. The string cast
		/// throws if the stored value is not a string, such as a DWORD.
		/// </summary>
		private string getAutomation(string type)
		{
			string val = "";
			if (!string.IsNullOrEmpty(userID))
			{
				Microsoft.Win32.RegistryKey theKey = Reg_GetCurrentUser(@GetRealProductCurrentUserRegPath(@"Software\OBSAZA\OmniStore\YoStore\" + userID + @"\BackupSetting"));
				val = (string)theKey.GetValue(type);
				theKey.Close();
			}
			return val;
		}

		private void setBackupFirstRun(string status)
		{
			Microsoft.Win32.RegistryKey theKey = Reg_GetCurrentUser(@GetRealProductCurrentUserRegPath(@"Software\OBSAZA\OmniStore\YoStore\" + userID + @"\Stat"));


			if (status == "")
				theKey.SetValue("BackupFirstRun", "");
			else
				theKey.SetValue("BackupFirstRun", status);

			theKey.Close();
			theKey = null;
		}

		/// <summary>
		/// The value is written as given, so a null value makes SetValue throw to the caller.
		/// </summary>
		private void setBandWidth(string key, string value)
		{
			Microsoft.Win32.RegistryKey theKey = Reg_GetCurrentUser(@GetRealProductCurrentUserRegPath(@"Software\OBSAZA\OmniStore\YoStore\" + userID + @"\Stat"));

			theKey.SetValue(key, value);
			theKey.Close();
		}

		/// <summary>
		/// Finds which root folder the path belongs to and overwrites that root's statistic. Roots
		/// are checked in this order: main sync folder, then special folders, then backup folders,
		/// and the first match wins. Matching is a case-insensitive prefix test. The subkey name is
		/// the root path with both kinds of slash turned into underscores, so C:\Data becomes
		/// C:_Data.
		/// </summary>
		private void updateRuleStatValue(string path, string key, long value)
		{
			try
			{
				string installFolderKey = "";
				if (path.ToLower().StartsWith(mainSyncFolderPath.ToLower()))
					installFolderKey = mainSyncFolderPath;

				if (installFolderKey == "")
				{
					for (int i = 0; i < specialFolderListCount; i++)
					{
						string tmpSpecialFolderLocalPath = specialFolderLocalPathList[i];
						// A trailing backslash is added only when the folder exists on disk, so
						// the prefix then matches only entries inside it. A folder that no longer
						// exists is compared as a bare path.
						if (Directory.Exists(tmpSpecialFolderLocalPath))
						{
							tmpSpecialFolderLocalPath = tmpSpecialFolderLocalPath + @"\";
						}
						if (path.ToLower().StartsWith(tmpSpecialFolderLocalPath.ToLower()))
						{
							installFolderKey = specialFolderLocalPathList[i];
							break;
						}
					}
				}

				if (installFolderKey == "")
				{

					for (int i = 0; i < backupFolderListCount; i++)
					{
						string tmpBackupFolderLocalPath = backupFolderLocalPathList[i];
						if (Directory.Exists(tmpBackupFolderLocalPath))
						{
							tmpBackupFolderLocalPath = tmpBackupFolderLocalPath + @"\";
						}
						if (path.ToLower().StartsWith(tmpBackupFolderLocalPath.ToLower()))
						{
							installFolderKey = backupFolderLocalPathList[i];
							break;
						}
					}
				}

				// When no root matches, installFolderKey is "" and the key path ends at Stat\ with
				// an empty last segment.
				Microsoft.Win32.RegistryKey theKey1 = Reg_GetCurrentUser(@GetRealProductCurrentUserRegPath(@"Software\OBSAZA\OmniStore\YoStore\" + userID + @"\Stat\" + installFolderKey.Replace(@"\", "_").Replace("/", "_")));

				// Stored as a decimal string, replacing any earlier value.
				theKey1.SetValue(key, Convert.ToString(value));
				theKey1.Close();
			}
			catch (Exception ex)
			{
				logger.debugLog("ERROR", "updateRuleStatValue: Unexpected error. " + ex.Message);
			}
		}

		/// <summary>
		/// Uses the same root lookup as updateRuleStatValue, but adds to the stored number instead
		/// of replacing it. An empty path skips the lookup and uses the empty segment.
		/// </summary>
		private void addRuleStatValue(string path, string key, long value)
		{
			try
			{
				long lVal;
				string installFolderKey = "";

				if (path != "")
				{
					if (path.ToLower().StartsWith(mainSyncFolderPath.ToLower()))
						installFolderKey = mainSyncFolderPath;

					if (installFolderKey == "")
					{
						for (int i = 0; i < specialFolderListCount; i++)
						{
							string tmpSpecialFolderLocalPath = specialFolderLocalPathList[i];
							if (Directory.Exists(tmpSpecialFolderLocalPath))
							{
								tmpSpecialFolderLocalPath = tmpSpecialFolderLocalPath + @"\";
							}
							if (path.ToLower().StartsWith(tmpSpecialFolderLocalPath.ToLower()))
							{
								installFolderKey = specialFolderLocalPathList[i];
								break;
							}
						}
					}

					if (installFolderKey == "")
					{
						for (int i = 0; i < backupFolderListCount; i++)
						{

							string tmpBackupFolderLocalPath = backupFolderLocalPathList[i];
							if (Directory.Exists(tmpBackupFolderLocalPath))
							{
								tmpBackupFolderLocalPath = tmpBackupFolderLocalPath + @"\";
							}
							if (path.ToLower().StartsWith(tmpBackupFolderLocalPath.ToLower()))
							{
								installFolderKey = backupFolderLocalPathList[i];
								break;
							}
						}
					}
				}
				else
					installFolderKey = "";

				Microsoft.Win32.RegistryKey theKey = Reg_GetCurrentUser(@GetRealProductCurrentUserRegPath(@"Software\OBSAZA\OmniStore\YoStore\" + userID + @"\Stat\" + installFolderKey.Replace(@"\", "_").Replace("/", "_")));
				// A missing value gives null, which Convert.ToInt64 turns into 0. For example, a
				// stored "150" plus a value of 50 is saved as "200". Stored text that is not a
				// number throws; the error is logged and the value is left unchanged.
				lVal = Convert.ToInt64((string)theKey.GetValue(key)) + value;
				theKey.SetValue(key, Convert.ToString(lVal));

				theKey.Close();

			}
			catch (Exception ex)
			{
				logger.debugLog("ERROR", "addRuleStatValue: Unexpected error. " + ex.Message);
			}
		}

		private void addOnProcessingFileValue(string key, string name, long value)
		{
			try
			{
				Microsoft.Win32.RegistryKey theKey = Reg_GetCurrentUser(@GetRealProductCurrentUserRegPath(@"Software\OBSAZA\OmniStore\YoStore\" + userID + @"\Stat\" + key));
				// Same read, add and write as addRuleStatValue, but under Stat\key with no folder
				// lookup; a missing value counts as 0.
				long lVal = Convert.ToInt64((string)theKey.GetValue(name)) + value;
				theKey.SetValue(name, Convert.ToString(lVal));

				theKey.Close();

			}
			catch (Exception ex)
			{
				logger.debugLog("ERROR", "addOnProcessingFileValue: Unexpected error. " + ex.Message);
			}

		}



		/// <summary>
		/// Application.Exit asks the message loops to close and then returns. The caller keeps
		/// running after this call, as deleteFolderFile does.
		/// </summary>
		public void checkMainSyncFolderExist()
		{
			if (!Directory.Exists(mainSyncFolderPath))
			{
				logger.debugLog("INFO", "checkMainSyncFolderExist exit :mainSyncFolderPath not exist!!");
				logger.debugLog("ERROR", "checkMainSyncFolderExist End App");
				Application.Exit();
				return;
			}
		}

		/// <summary>
		/// Removes a server folder or file by ID and returns true only when the reply holds
		/// "&lt;status&gt;0&lt;/status&gt;". With no token it returns false before posting.
		/// Deleting the main sync folder is refused by comparing trimmed IDs. When isBackup is
		/// true, the request carries ComputerSeq and postData gets isBackup. A different inUserId
		/// sends that user's ID with isgroupaware=1 and passes an extra true to postData.
		/// </summary>
		public bool deleteFolderFile(string type, string currentID, bool isBackup, string inUserId)
		{
			checkMainSyncFolderExist();
			bool ret = false;
			if (tokenString == "")
				return ret;

			// An empty etag is replaced by "system.new". The field keeps that value for later
			// calls.
			if (etagString == "")
				etagString = "system.new";

			if (type == "FOLDER" && currentID.Trim() == mainSyncFolderID.Trim())
				return false;

			string sendData;
			string returnData;
			string xxml;
			if (isBackup == true)
			{
				xxml = "<computerseq>" + ComputerSeq + "</computerseq>";
			}
			else
			{
				xxml = "";
			}
			if (string.IsNullOrEmpty(inUserId) || inUserId == userID)
			{
				sendData = "<remove><token>" + tokenString + "</token>";
				sendData += "<scrip>" + etagString + "</scrip>";
				sendData += "<userid>" + userID + "</userid>" + xxml;
				sendData += "<id>" + currentID + "</id>";
				sendData += "<isencrypted>0</isencrypted>";
				sendData += "<issharing>0</issharing>";
				sendData += "</remove>";
				if (type == "FOLDER")
					returnData = postData(SURL1.infoRelayURL + "/folder/remove/", sendData, isBackup);
				else
					returnData = postData(SURL1.infoRelayURL + "/file/remove/", sendData, isBackup);
			}
			else
			{
				sendData = "<remove><token>" + tokenString + "</token>";
				sendData += "<scrip>" + etagString + "</scrip>";
				sendData += "<userid>" + inUserId + "</userid>" + xxml;
				sendData += "<id>" + currentID + "</id>";
				sendData += "<isencrypted>0</isencrypted>";
				sendData += "<issharing>0</issharing>";
				sendData += "<isgroupaware>1</isgroupaware>";
				sendData += "</remove>";
				if (type == "FOLDER")
					returnData = postData(SURL1.infoRelayURL + "/folder/remove/", sendData, isBackup, true);
				else
					returnData = postData(SURL1.infoRelayURL + "/file/remove/", sendData, isBackup, true);
			}

			// The token is masked as *** before the request is logged.
			if (ShowAllLog == true) logger.debugLog("INFO", "deleteFolderFile: mXML:" + (string.IsNullOrEmpty(tokenString) ? sendData : sendData.Replace(tokenString, "***")));
			if (ShowAllLog == true) logger.debugLog("INFO", "deleteFolderFile: responseXML:" + returnData);

			if (returnData.IndexOf("<status>0</status>") != -1)
			{
				logger.addHistory("delete " + type + ":" + currentID, "OK", isBackup);
				ret = true;
				return ret;
			}
			try
			{
				// The length runs to "</status>", so the logged text still starts with the opening
				// tag, for example "<status>5". If either tag is missing, IndexOf gives -1,
				// Substring throws, and the empty catch skips the log.
				string retStatus = returnData.Substring(returnData.IndexOf("<status>"), returnData.IndexOf("</status>") - returnData.IndexOf("<status>"));
				logger.debugLog("ERROR", "deleteFolderFile status:" + retStatus);
			}
			catch
			{
			}
			return ret;
		}

		/// <summary>
		/// Same request shape as deleteFolderFile but with a parent element. The computerseq
		/// fragment is always empty and postData always gets false. This method has no main-folder
		/// guard and no call to checkMainSyncFolderExist.
		/// </summary>
		public bool MoveFolderFile(string type, string currentID, string newParentID, string inUserId)
		{
			if (tokenString == "")
				return false;

			if (etagString == "")
				etagString = "system.new";

			string sendData;
			string returnData;
			string xxml = "";

			if (string.IsNullOrEmpty(inUserId) || inUserId == userID)
			{
				sendData = "<move><token>" + tokenString + "</token>";
				sendData += "<scrip>" + etagString + "</scrip>";
				sendData += "<userid>" + userID + "</userid>"+xxml;
				sendData += "<id>" + currentID + "</id>";
				sendData += "<parent>" + newParentID + "</parent>";
				sendData += "<issharing>0</issharing>";
				sendData += "</move>";

				if (type == "FOLDER")
				{
					returnData = postData(SURL1.infoRelayURL + "/folder/move/", sendData, false);
				}
				else
				{
					returnData = postData(SURL1.infoRelayURL + "/file/move/", sendData, false);
				}
			}
			else
			{
				sendData = "<move><token>" + tokenString + "</token>";
				sendData += "<scrip>" + etagString + "</scrip>";
				sendData += "<userid>" + inUserId + "</userid>"+xxml;
				sendData += "<id>" + currentID + "</id>";
				sendData += "<parent>" + newParentID + "</parent>";
				sendData += "<issharing>0</issharing>";
				sendData += "<isgroupaware>1</isgroupaware>";
				sendData += "</move>";

				if (type == "FOLDER")
				{
					returnData = postData(SURL1.infoRelayURL + "/folder/move/", sendData, false, true);
				}
				else
				{
					returnData = postData(SURL1.infoRelayURL + "/file/move/", sendData, false, true);
				}
			}

			if (returnData.IndexOf("<status>0</status>") != -1)
			{
				logger.debugLog("INFO", "MoveFolderFile OK!");
				return true;
			}
			else
			{
				logger.debugLog("INFO", "MoveFolderFile Fail!");
				return false;
			}
		}

		/// <summary>
		/// Downloads remoteFilename into localFilename and returns bytes and a status: download_ok,
		/// wr_error, op_stop_by_user, net_error or unknown_Err. receivedBytes starts at offset, so
		/// the returned count includes bytes already on disk. Failure and stop paths report 0
		/// bytes.
		/// </summary>
		public downloadFileFromWeb_Return downloadFileFromWeb(string remoteFilename, string localFilename, string originalFilename, long offset)
		{
			BulkProcess.downloadFileFromWeb_Return fileFromWeb_Return = default(BulkProcess.downloadFileFromWeb_Return);
			fileFromWeb_Return.receibeByte = 0L;
			fileFromWeb_Return.status = BulkProcess.downloadFile_status.unknown_Err;
			long receivedBytes = offset;
			Stream responseStream = null;
			FileStream fileStream = null;
			WebResponse webResponse = null;
			WebProxy webproxy;
			try
			{
				HttpWebRequest staturl = (HttpWebRequest)WebRequest.Create(remoteFilename);
				string cookie = "Cookie=OMNISTORE_VER=1_0;";
				// The cookie first passes through OBPD.LastCommand. That object's data is set by
				// setLastCommandData after a completed stream.
				cookie = this.OBPD.LastCommand.AddLastCommandToHeader(cookie);
				// The rand part uses the current ticks, so the cookie differs on each request.
				cookie = string.Concat(new object[]
				{
					cookie,
					";c=0;v=",
					this.versionString,
					";BRIVETIX_MANU=",
					this.stringManufacturer,
					";BRIVETIX_PROD=",
					this.stringProductName,
					";OS_VER=",
					Convert.ToString(Environment.OSVersion.Version.Major),
					" ",
					Convert.ToString(Environment.OSVersion.Version.Minor),
					";sid=",
					this.sequenceID,
					";rand=",
					DateTime.Now.Ticks
				});
				staturl.Headers.Add("Cookie", cookie);
				staturl.Headers.Add("x-asc-sid", this.sequenceID);
				staturl.Headers.Add("x-asc-os-version", Convert.ToString(Environment.OSVersion.Version.Major) + "." + Convert.ToString(Environment.OSVersion.Version.Minor));
				staturl.Headers.Add("x-asc-sid-version", this.versionString);
				staturl.Headers.Add("x-asc-device-name", this.GetMachineName());
				staturl.Headers.Add("x-asc-device-maker", this.stringManufacturer);
				staturl.Headers.Add("x-asc-device-model", this.stringProductName);
				// HttpWebRequest.Timeout covers GetResponse. Reads from the response stream are
				// governed by ReadWriteTimeout, not by this value.
				staturl.Timeout = 60000;
				string useProxy = "";
				string proxyUid = "";
				string proxyPassword = "";
				string proxyUrl = "";
				string proxyPort = "";
				string proxyDomain = "";
				RegistryKey registryKey = Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath(@"Software\OBSAZA\OmniStore\YoStore"));
				try
				{
					// The result is thrown away. A non-numeric UploadSpeedInKbps throws here,
					// which sends the code to the catch and turns the proxy off; a missing value
					// converts to 0 and does not.
					Convert.ToInt32((string)registryKey.GetValue("UploadSpeedInKbps"));
					useProxy = (string)registryKey.GetValue("UseProxy");
					proxyUid = (string)registryKey.GetValue("ProxyUID");
					proxyPassword = (string)registryKey.GetValue("ProxyPassword");
					proxyUrl = (string)registryKey.GetValue("ProxyUrl");
					proxyPort = (string)registryKey.GetValue("ProxyPort");
				}
				catch
				{
					useProxy = "N";
					proxyUid = "";
					proxyPassword = "";
					proxyUrl = "";
					proxyPort = "";
				}
				try
				{
					if ((string)registryKey.GetValue("DebugShowAll") == "1")
					{
						this.ShowAllLog = true;
					}
				}
				catch
				{
					this.ShowAllLog = false;
				}
				if (this.ShowAllLog)
				{
					this.logger.debugLog("INFO", "downloadFileFromWeb : " + remoteFilename);
				}

				// "Y" uses an explicit proxy built from the URL and port, with credentials if a
				// user ID is set. "A" uses the system default proxy. Any other value, including
				// null, connects directly. Expect100Continue is process-wide, so it also affects
				// other requests.
				if (useProxy == "Y")
				{
					ServicePointManager.Expect100Continue = false;
					webproxy = new WebProxy("http://" + proxyUrl + ":" + proxyPort + "/");
					if (!string.IsNullOrEmpty(proxyUid))
					{
						NetworkCredential networkCredential = new NetworkCredential(proxyUid, proxyPassword);
						if (proxyDomain.Length > 0)
						{
							networkCredential.Domain = proxyDomain;
						}
						webproxy.Credentials = networkCredential;
					}
					staturl.Proxy = webproxy;
				}
				else if (useProxy == "A")
				{
					staturl.Proxy = WebRequest.DefaultWebProxy;
				}
				else
				{
					staturl.Proxy = null;
				}
				staturl.UserAgent = "Mozilla 5.0";
				DateTime now = DateTime.Now;
				if (staturl != null)
				{
					DateTime startTime = DateTime.Now;
					if (this.ShowAllLog)
					{//debug mode
						startTime = DateTime.Now;
					}
					// Address then holds the URI that finally answered after any redirects, which
					// the error-page check below reads.
					webResponse = staturl.GetResponse();
					string absoluteUri = staturl.Address.AbsoluteUri;
					if (this.ShowAllLog)
					{
						this.logger.debugLog("INFO", "downloadFileFromWeb  AbsoluteUri:" + absoluteUri);
					}
					// 確認檔案伺服器是否回傳錯誤頁
					if ((absoluteUri.IndexOf("/?fe=") >= 0) ||
							(absoluteUri.IndexOf("/a/#/error/") >= 0))
					{
						// The code is the text after the first "=" or after "/a/#/error/", which
						// is 11 characters long. For example, ".../a/#/error/403" gives "403". If
						// both markers are present, the error-path code wins because it is read
						// second. An empty code falls through and the page body is saved as the
						// file.
						string wr_err = "";
						if (absoluteUri.IndexOf("/?fe=") >= 0)
						{
							try
							{
								wr_err = absoluteUri.Substring(staturl.Address.AbsoluteUri.IndexOf("=") + 1);
							}
							catch
							{
							}
						}
						if (absoluteUri.IndexOf("/a/#/error/") >= 0)
						{
							try
							{
								wr_err = absoluteUri.Substring(staturl.Address.AbsoluteUri.IndexOf("/a/#/error/") + 11);
							}
							catch
							{
							}
						}
						if (!string.IsNullOrEmpty(wr_err))
						{
							this.logger.debugLog("ERROR", string.Concat(new string[]
						{
							"Download File Error ",
							wr_err,
							":",
							originalFilename
						}));
							fileFromWeb_Return.wr_err = wr_err;
							fileFromWeb_Return.status = BulkProcess.downloadFile_status.wr_error;
							webResponse.Close();
							webResponse = null;
							registryKey.Close();
							return fileFromWeb_Return;
						}
					}
					// ContentLength is -1 when the server sends no length, and the percent below
					// then stays 0.
					long contentLength = webResponse.ContentLength;
					if (webResponse != null)
					{
						responseStream = webResponse.GetResponseStream();
						if (offset == 0L)
						{
							// File.Create empties an existing file. FileMode.Append keeps existing
							// bytes and creates the file if it is missing.
							fileStream = File.Create(localFilename);
						}
						else
						{
							fileStream = new FileStream(localFilename, FileMode.Append);
						}
						byte[] buffer = new byte[1024];
						int readBytes;
						do
						{
							// Checked before each 1 KB read. A stop leaves the partial file on
							// disk and reports 0 bytes.
							if (!this.getBackupEnable() || this.getDisableSync())
							{
								if (webResponse != null)
								{
									webResponse.Close();
									webResponse = null;
								}
								if (responseStream != null)
								{
									responseStream.Close();
									responseStream.Dispose();
									responseStream = null;
								}
								if (fileStream != null)
								{
									fileStream.Close();
									fileStream.Dispose();
									fileStream = null;
								}
								fileFromWeb_Return.receibeByte = 0L;
								fileFromWeb_Return.status = BulkProcess.downloadFile_status.op_stop_by_user;
								return fileFromWeb_Return;
							}
							readBytes = responseStream.Read(buffer, 0, buffer.Length);
							// The final read returns 0, so a zero-length write happens before the
							// loop ends.
							fileStream.Write(buffer, 0, readBytes);
							receivedBytes += (long)readBytes;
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
							int percent = 0;
							if (contentLength > 0L)
							{
								// For example, offset 0 with 512 KB read of a 2 MB body gives 25.
								percent = Convert.ToInt32(receivedBytes * 100L / contentLength);
							}
							string tmpDownloadFilePath = Path.GetFileName(originalFilename);
							// The tooltip shows at most 30 characters of the file name, followed
							// by "...".
							if (tmpDownloadFilePath.Length > 30)
							{
								tmpDownloadFilePath = tmpDownloadFilePath.Substring(0, 30) + "...";
							}
							this.setToolTip(tmpDownloadFilePath + " " + Convert.ToString(percent) + "%");
							// ProcessedSize is kept only for files under the main sync folder;
							// ClearMySyncFolderNowDownLoadFIleInfo clears it under the same test.
							if (originalFilename.ToLower().StartsWith(this.mainSyncFolderPath.ToLower()))
							{
								this.updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "ProcessedSize", receivedBytes.ToString());
							}
						}
						while (readBytes > 0);
						if (this.ShowAllLog)
						{
							long sizeMB = 0L;
							TimeSpan timeSpan = new TimeSpan(DateTime.Now.Ticks - startTime.Ticks);
							if (offset > 0L)
							{
								try
								{
									// Integer division rounds down, so 3,500,000 bytes are logged
									// as 3 MB.
									sizeMB = (receivedBytes - offset) / 1024L / 1024L;
								}
								catch
								{
									sizeMB = 0L;
								}
								this.logger.debugLog("INFO", string.Concat(new object[]
							{
								"!! Download File start form byte",
								offset,
								" Sec:",
								timeSpan.TotalSeconds,
								", MB:",
								sizeMB,
								" , originalFilename:",
								originalFilename
							}));
							}
							else
							{
								try
								{
									sizeMB = receivedBytes / 1024L / 1024L;
								}
								catch
								{
									sizeMB = 0L;
								}
								this.logger.debugLog("INFO", string.Concat(new object[]
							{
								"!! Download File Sec:",
								timeSpan.TotalSeconds,
								", MB:",
								sizeMB,
								" , originalFilename:",
								originalFilename
							}));
							}
						}
					}
					this.setToolTip("");
					DateTime endTime = DateTime.Now;
					// commandTime is whole seconds since unix_start_time. delayTime is
					// milliseconds since just before GetResponse.
					long commandTime = Convert.ToInt64((endTime - this.unix_start_time).TotalSeconds);
					long delayTime = (long)(endTime - now).TotalMilliseconds;
					string checksum = "directdownload";
					long prcessByteSize = receivedBytes;
					this.OBPD.LastCommand.setLastCommandData(checksum, commandTime, delayTime, prcessByteSize);
				}
				try
				{
					if (webResponse != null)
					{
						webResponse.Close();
						webResponse = null;
					}
					if (responseStream != null)
					{
						responseStream.Close();
						responseStream.Dispose();
						responseStream = null;
					}
					if (fileStream != null)
					{
						fileStream.Close();
						fileStream.Dispose();
						fileStream = null;
					}
				}
				catch
				{
				}
				try
				{
					// LCTWS is cleared after a completed download and set to "1" on a WebException
					// below.
					Reg_GetCurrentUser(this.GetRealProductCurrentUserRegPath(@"Software\ECAREME\OmniStore\YoStore"), RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue("LCTWS", "");
				}
				catch
				{
				}
				registryKey.Close();
				registryKey = null;
				fileFromWeb_Return.receibeByte = receivedBytes;
				fileFromWeb_Return.status = BulkProcess.downloadFile_status.download_ok;
			}
			catch (WebException ex)
			{
				// Flags the relay connection as failed for SURL1.
				SURL1.inwebRelayURL_lastConnFail = true;
				try
				{
					Reg_GetCurrentUser(@GetRealProductCurrentUserRegPath(@"Software\ECAREME\OmniStore\YoStore"), RegistryKeyPermissionCheck.ReadWriteSubTree).SetValue("LCTWS", "1");
				}
				catch
				{
				}
				logger.debugLog("ERROR", "downloadFileFromWeb web error, message = " + ex.Message + ", stack trace = " + ex.StackTrace);
				try
				{
					if (webResponse != null)
					{
						webResponse.Close();
						webResponse = null;
					}
					if (responseStream != null)
					{
						responseStream.Close();
						responseStream.Dispose();
						responseStream = null;
					}
					if (fileStream != null)
					{
						fileStream.Close();
						fileStream.Dispose();
						fileStream = null;
					}
				}
				catch
				{
				}

				// 多組流量中，任一組流量用完，回到開啟OP，OP會判斷狀態關閉OU並出現提醒視窗
				try
				{
					// Only an HTTP 403 calls CallApiStatus2OP. Other web errors just return
					// net_error.
					if ((ex.Status == WebExceptionStatus.ProtocolError) &&
					 (ex.Response != null) &&
					 (((HttpWebResponse)ex.Response).StatusCode == HttpStatusCode.Forbidden))
					{
						this.CallApiStatus2OP();
					}
				}
				catch
				{ }


				fileFromWeb_Return.receibeByte = 0L;
				fileFromWeb_Return.status = BulkProcess.downloadFile_status.net_error;
			}
			catch (Exception ex2)
			{
				logger.debugLog("ERROR", "downloadFileFromWeb error, message = " + ex2.Message + ", stack trace = " + ex2.StackTrace);
				try
				{
					if (webResponse != null)
					{
						webResponse.Close();
						webResponse = null;
					}
					if (responseStream != null)
					{
						responseStream.Close();
						responseStream.Dispose();
						responseStream = null;
					}
					if (fileStream != null)
					{
						fileStream.Close();
						fileStream.Dispose();
						fileStream = null;
					}
				}
				catch
				{
				}
				fileFromWeb_Return.receibeByte = 0L;
				fileFromWeb_Return.status = BulkProcess.downloadFile_status.unknown_Err;
			}
			return fileFromWeb_Return;
		}


		/// <summary>
		/// Returns the stored TransID for a file and hash, or "" when the key or value is missing
		/// or any error occurs. OpenSubKey is read-only and does not create the key.
		/// </summary>
		private string getDownloadTransID(string filePath, string hashValue)
		{
			try
			{
				string val = "";
				// Both kinds of slash become underscores and the name is cut to 200 characters
				// before the hash is appended. For example, "C:\A\b.txt" with hash "h1" gives
				// "C:_A_b.txth1". setDownloadTransID builds the same name.
				filePath = filePath.Replace("\\", "_").Replace("/", "_");
				if (filePath.Length > 200)
				{
					filePath = filePath.Substring(0, 200);
				}


				// Here GetRealProductCurrentUserRegPath wraps only the base path, and userID and
				// the subkey are appended after it.
				RegistryKey theKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey(@GetRealProductCurrentUserRegPath(@"Software\ECAREME\OmniStore\YoStore\") + userID + @"\DownloadTransaction\" + filePath + hashValue);
				if (theKey == null)
				{
					return "";
				}
				val = (string)theKey.GetValue("TransID");
				if (val == null)
				{
					return "";
				}


				theKey.Close();
				theKey = null;
				return val;
			}
			catch
			{
				return "";
			}



		}

		/// <summary>
		/// Records the last downloaded file under BackupSetting. Errors are ignored, including the
		/// one SetValue raises on a null value.
		/// </summary>
		private void setLastDownloadFile(string value)
		{

			try
			{
				RegistryKey theKey = Reg_GetCurrentUser(@GetRealProductCurrentUserRegPath(@"Software\ECAREME\OmniStore\YoStore\" + userID + @"\BackupSetting\"));


				theKey.SetValue("LastDownloadFile", value);


				theKey.Close();
			}
			catch
			{ }


		}

		/// <summary>
		/// An empty transactionID deletes the file's whole transaction subtree. If that subtree
		/// does not exist, DeleteSubKeyTree throws and the catch ignores it.
		/// </summary>
		private void setDownloadTransID(string filePath, string hashValue, string transactionID)
		{
			try
			{
				RegistryKey theKey;

				filePath = filePath.Replace("\\", "_").Replace("/", "_");
				if (filePath.Length > 200)
				{
					filePath = filePath.Substring(0, 200);
				}
				if (transactionID == "")
				{
					theKey = Reg_GetCurrentUser(@GetRealProductCurrentUserRegPath(@"Software\ECAREME\OmniStore\YoStore\" + userID + @"\DownloadTransaction"));
					theKey.DeleteSubKeyTree(filePath + hashValue);
				}
				else
				{
					theKey = Reg_GetCurrentUser(@GetRealProductCurrentUserRegPath(@"Software\ECAREME\OmniStore\YoStore\" + userID + @"\DownloadTransaction\" + filePath + hashValue));
					theKey.SetValue("TransID", transactionID);
					// Time is written only when it is not already there, so it keeps the moment
					// the first ID was stored. SetValue saves the DateTime as its string form.
					if ((string)theKey.GetValue("Time") == null)
					{
						theKey.SetValue("Time", DateTime.Now);
					}


					theKey.Close();
					theKey = null;
				}
			}
			catch
			{ }

		}

		/// <summary>
		/// Always clears the download FilePath. The main sync folder progress values are cleared
		/// only for paths under that folder, the same test downloadFileFromWeb uses before writing
		/// ProcessedSize.
		/// </summary>
		private void ClearMySyncFolderNowDownLoadFIleInfo(string downloadPath)
		{
			updateOnProcessingFileValue("OnProcessingDownloadFile", "FilePath", "");

			if (downloadPath.ToLower().StartsWith(mainSyncFolderPath.ToLower()))
			{
				updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "Direction", "");
				updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "FilePath", "");
				updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "ProcessedSize", "");
				updateOnProcessingFileValue("OnProcessingMySyncFolderFile", "FileSize", "");
			}
		}


	}
}
