/*
 * Gets a login token from the storage service. When no gateway URL is known, requestToken first
 * asks the service portal for one through requestServiceGateway, then posts the credentials to
 * that gateway. It keeps the returned token, relay hosts and package limits. Both steps build an
 * XML body, send it with postData and parse the XML reply. The outcome goes into status and
 * lastError: "2" when no usable credentials are set or the reply carries status 2, "999" when a
 * step fails, otherwise the server's own status. postData adds device and version headers, can
 * encrypt the body, throttles the upload and records timing that the next request's cookie
 * reports.
 */
using System;

using Obsaza.Utility;
using System.IO;
using System.Text;
using System.Net;

using System.Xml;
using System.Security.Cryptography;

using System.Threading;
using Microsoft.Win32;
using log4net;

namespace RalvoRio.Yostore
{
    internal class AAA
    {
        /// <summary>
        /// Sent as the sid cookie value and the x-asc-sid header on every request; also the initial
        /// sequenceID.
        /// </summary>
        const string SID = "10001";

        public bool isPrivate = false;

        /// <summary>
        /// Measurements of the previous postData call: end time in ticks, milliseconds from the end
        /// of the upload to the end of reading the reply, and body length in characters. The next
        /// request's cookie sends them, and they are overwritten only after that request's reply is
        /// read.
        /// </summary>
        private long lastActionTime;
        private long lastActionDelta;
		private long lastActionLength;

        public string PrivateDomain = "";
        public string PrivateSGURL = "";
        public string PrivateSGAreaName = "";

        public string versionString="";
        public string fileRelayURL = "";
        public string infoRelayURL = "";
        public string webRelayURL = "";
        public string userLanguage = "";
        public string encryptedAPI = "";
        public string tokenString = "";
        public string etagString = "";
        public string packageDisplay = "";
        public string maxfilesize = "";
        public string sequenceID = SID;
        public string stringProgKey = "";
        public string maxBackupPC = "0";

        private string lastActionCommand = "";

        public string eth0MACAddress = "";

        public string stringUUID = "";
        public string stringManufacturer = "";
        public string stringProductName = "";
        public string stringSystemSerialNumber = "";
        public string strOS = "";
        /// <summary>
        /// Result code of the latest call. It is "0" until a call sets it, then "2", "999" or the
        /// status text from the token reply; lastError is set alongside it.
        /// </summary>
        public string status = "0";
        public string lastError = "";


        public string reg_prefix = "Software\\";
        static private AAA aaa;

        /// <summary>
        /// Creates the single instance on the first call and returns that same object afterwards;
        /// the constructor is private.
        /// </summary>
        static public AAA getInstance()
        {
            if (aaa == null)
            {
                aaa = new AAA();
            }
            return aaa;
        }

        /// <summary>
        /// Reads the version value from the current user's registry key. If the value is absent,
        /// GetValue yields null and versionString becomes null; an exception leaves it empty.
        /// </summary>
        private AAA()
        {
            try
            {
                RegistryKey regEntry = Registry.CurrentUser.CreateSubKey(reg_prefix + "OBSAZA" + "\\" + "OmniStore" + "\\" + "YoStore");
                versionString = (string)regEntry.GetValue("Version");
                regEntry.Close();
                regEntry = null;
            }
            catch
            {
            }
        }

        /// <summary>
        /// 要求服務網關
        /// </summary>
        private void requestServiceGateway()
        {
            if (isPrivate && this.PrivateSGURL.Trim().Length > 0)
            { AldeRo.Preferences.Yostore.serviceGatewayURL = "https://" + this.PrivateSGURL; return; }

            string st = "";
            string rs = "";


            string strPackageDisplay = "";

            Logger.Info("start requestServiceGateway");

            try
            {
                XmlDocument xd = new XmlDocument();

                // Nothing is sent without a user name and password, or for the user name "user";
                // status "2" is recorded instead.
                if (AldeRo.Preferences.Yostore.CurrentUser == "" || AldeRo.Preferences.Yostore.password == "" || AldeRo.Preferences.Yostore.CurrentUser == "user")
                {
                    status = "2";
                    lastError = status;           
                    return;
                }

                if (isPrivate && PrivateDomain != "")
                {
                    st = "<requestservicegateway>" + "<userid>" + System.Security.SecurityElement.Escape(AldeRo.Preferences.Yostore.CurrentUser) + "</userid>" + "<hashpwd>" + System.Security.SecurityElement.Escape(AldeRo.Preferences.Yostore.password) + "</hashpwd>" + "<language>" + userLanguage + "</language>" + "<service>1</service>" + "<domain>" + PrivateDomain + "</domain>" + "<time>2008/1/1</time>" + strPackageDisplay + "</requestservicegateway>";
                }
                else
                {
                    st = "<requestservicegateway>" + "<userid>" + System.Security.SecurityElement.Escape(AldeRo.Preferences.Yostore.CurrentUser) + "</userid>" + "<hashpwd>" + System.Security.SecurityElement.Escape(AldeRo.Preferences.Yostore.password) + "</hashpwd>" + "<language>" + userLanguage + "</language>" + "<service>1</service>" + "<time>2008/1/1</time>" + strPackageDisplay + "</requestservicegateway>";
                }
                rs = postData(AldeRo.Preferences.Yostore.servicePortalURL + "/member/requestservicegateway/", st);

                // A plain text search catches a status-2 reply before parsing. After a postData
                // failure the reply is "<status>999</status>". That text parses but has no
                // requestservicegateway root, so the lookup below throws and the inner catch
                // swallows it. The gateway URL then stays empty and status becomes "999".
                if (rs.IndexOf("<status>2</status>") != -1)
                {
                    Logger.Error("requestServiceGateway Status = 2");
                    status = "2";
                    lastError = status;
                    return;
                }

                xd.LoadXml(rs);
                
                #region requestservicegateway
                try
                {
                    XmlNodeList answerList = xd.SelectNodes("requestservicegateway");
                    Logger.Info("serviceGatewayURL status = " + answerList.Item(0).SelectNodes("status").Item(0).InnerText);

                    #region 設定servicegateway

                    //設定serviceGatewayURL
                    if (!isPrivate)
                    {
                        // Public mode prefers the servicegateway element. It falls back to
                        // wesservicegateway when the first is missing or empty. If the fallback
                        // element is missing too, the enclosing catch swallows the exception.
                        try
                        {
                            AldeRo.Preferences.Yostore.serviceGatewayURL = answerList.Item(0).SelectNodes("servicegateway").Item(0).InnerText;
                        }
                        catch
                        {
                            AldeRo.Preferences.Yostore.serviceGatewayURL = "";

                        }
                        if (AldeRo.Preferences.Yostore.serviceGatewayURL == "")
                        {

                            AldeRo.Preferences.Yostore.serviceGatewayURL = answerList.Item(0).SelectNodes("wesservicegateway").Item(0).InnerText;
                        }
                    }
                    else //公司版要走wws
                    {
                        // Private mode tries the same two elements in the opposite order.
                        try
                        {
                            AldeRo.Preferences.Yostore.serviceGatewayURL = answerList.Item(0).SelectNodes("wesservicegateway").Item(0).InnerText;
                        }
                        catch
                        {
                            AldeRo.Preferences.Yostore.serviceGatewayURL = "";

                        }
                        if (AldeRo.Preferences.Yostore.serviceGatewayURL == "")
                        {

                            AldeRo.Preferences.Yostore.serviceGatewayURL = answerList.Item(0).SelectNodes("servicegateway").Item(0).InnerText;
                        }

                    }

                    Logger.Info("serviceGatewayURL = " + AldeRo.Preferences.Yostore.serviceGatewayURL);

                    #endregion
                }
                catch
                {
                }

                // Catches every path above that left no gateway URL, including exceptions
                // swallowed by the inner catch.
                if (AldeRo.Preferences.Yostore.serviceGatewayURL == "")
                {
                    status = "999";
                    lastError = status;
                    return ;
                }

                #endregion

                xd = null;

            }
            catch(Exception e)
            {
                // Failures outside the inner block, such as a reply that is not XML, clear the
                // gateway URL so the next requestToken asks again.
                Logger.Error("requestServiceGateway error : " + e.Message);
                status = "999";
                lastError = status;
                AldeRo.Preferences.Yostore.serviceGatewayURL = "";
                return;
            }
		}

        /// <summary>
        /// 取得token
        /// </summary>
        /// <returns></returns>
		public string requestToken()
		{
            // Returns "" when no gateway can be obtained; the gateway step's code then stays in
            // lastError and is copied to status. It returns "2" on a status-2 reply, "999" on any
            // exception, and otherwise the server's status text. Reply fields are assigned one at
            // a time, so a failure part way keeps the values already set.
            XmlDocument xd = new XmlDocument();

            string st="";
            string rs = "";

            Logger.Info("start requesttoken");

            try
            {
                // The gateway is fetched only while the shared URL is empty; the catch below
                // empties it so a failed call forces a new fetch.
                if (AldeRo.Preferences.Yostore.serviceGatewayURL == "")
                {
                    Logger.Info("serviceGatewayURL is null");
                    this.requestServiceGateway();
                    if (AldeRo.Preferences.Yostore.serviceGatewayURL == "")
                    {
                        status = lastError;
                        return "";
                    }
                }

                #region request
                System.Text.Encoding TxtEncode;
                TxtEncode = System.Text.Encoding.UTF8;
                // Private mode sends the password run through Des3.Des3EncodeECB with this key and
                // IV, as base64 in symmetrypwd.
                byte[] keyStr = Convert.FromBase64String("REPLACEwithYOUR3DESkeyBase64xxxx");
                byte[] bIv = new byte[] { 1, 2, 3, 4, 5, 6, 7, 8 };
                byte[] data = (byte[])TxtEncode.GetBytes(AldeRo.Preferences.Yostore.password);

                Byte[] encoData = Des3.Des3EncodeECB(keyStr, bIv, data);
                Byte[] encoData2 = Des3.Des3DecodeECB(keyStr, bIv, encoData);
                string st33 = Convert.ToBase64String(encoData);
                string st44 = System.Text.Encoding.UTF8.GetString(encoData2);
                SimpleEncrypt se = new SimpleEncrypt();
                MD5CryptoServiceProvider x = new MD5CryptoServiceProvider();
                // Public mode instead sends the MD5 of the lower-cased password's UTF-8 bytes as
                // 32 upper-case hex digits. BitConverter yields pairs like "9F-0A-...", and the
                // dashes are removed.
                string strd = System.BitConverter.ToString(x.ComputeHash(System.Text.Encoding.UTF8.GetBytes(AldeRo.Preferences.Yostore.password.ToLower()))).Replace("-", "");


                if (isPrivate)
                {
                    st = "<aaa>" + "<userid>" + System.Security.SecurityElement.Escape(AldeRo.Preferences.Yostore.CurrentUser) + "</userid>" + "<symmetrypwd>" + st33 + "</symmetrypwd>" + "<time>2008/1/1</time>" + "<progkey>" + stringProgKey + "</progkey>" + "<token>" + AldeRo.Preferences.UserID.LastTokenString + "</token>" + "</aaa>";
                }
                else
                {
                    st = "<aaa>" + "<userid>" + System.Security.SecurityElement.Escape(AldeRo.Preferences.Yostore.CurrentUser) + "</userid>" + "<password>" + strd + "</password>" + "<time>2008/1/1</time>" + "<progkey>" + stringProgKey + "</progkey>" + "<token>" + AldeRo.Preferences.UserID.LastTokenString + "</token>" + "</aaa>";
                }

                #endregion request

                #region post

                rs = postData(AldeRo.Preferences.Yostore.serviceGatewayURL + "/member/requesttoken/", st);


                if (rs.IndexOf("<status>2</status>") != -1)
                {
                    status = "2";
                    lastError = status;
                    return "2";
                }

                #endregion

                #region loadResponse

                // A postData failure yields "<status>999</status>". It parses, but with no aaa
                // root Item(0) is null, and the next read throws into the catch.
                xd.LoadXml(rs);

                XmlNodeList answerList = xd.SelectNodes("aaa");

                #endregion

                #region status

                // The server status is stored as it is, and the remaining elements are read
                // whatever it says. If the reply lacks any of them, the lookup throws and the
                // result becomes "999".
                status = answerList.Item(0).SelectNodes("status").Item(0).InnerText;
                lastError = status;

                Logger.Info("requesttoken response status = " + status);
                #endregion

                #region tokenString
                tokenString = answerList.Item(0).SelectNodes("token").Item(0).InnerText;
                #endregion

                #region InfoRelayURL
                // The reply holds bare host names, and the scheme is prepended here.
                infoRelayURL = "https://" + answerList.Item(0).SelectNodes("inforelay").Item(0).InnerText;
                Logger.Info("requesttoken response inforelay = " + infoRelayURL);
                #endregion

                #region FileRelayURL

                fileRelayURL = "http://" + answerList.Item(0).SelectNodes("filerelay").Item(0).InnerText;
                Logger.Info("requesttoken response filerelay = " + fileRelayURL);

                #endregion

                #region WebRelayURL

                webRelayURL = "https://" + answerList.Item(0).SelectNodes("webrelay").Item(0).InnerText;
                Logger.Info("requesttoken response webrelay = " + webRelayURL);
                #endregion

                #region etagString

                etagString = "0";

                XmlNodeList xList = answerList.Item(0).SelectNodes("package");

                packageDisplay = xList.Item(0).SelectNodes("display").Item(0).InnerText;
                maxfilesize = xList.Item(0).SelectNodes("maxfilesize").Item(0).InnerText;
                maxBackupPC = xList.Item(0).SelectNodes("maxbackuppc").Item(0).InnerText;

                Logger.Info("requesttoken response packageDisplay = " + packageDisplay);
                Logger.Info("requesttoken response maxBackupPC = " + maxBackupPC);
                #endregion

                xd = null;
                return status;
            }
            catch (Exception e)
            {
                // Clears the token and the gateway URL so the next call starts again from the
                // gateway request.
                Logger.Error("requesttoken error:" + e.Message);
                status = "999";
                lastError = status;
                tokenString = "";
                AldeRo.Preferences.Yostore.serviceGatewayURL = "";
                return status;
            }
		}

        /// <summary>
        /// get machine name and parse
        /// </summary>
        /// <returns></returns>
        private string GetMachineName()
        {
            string deviceName = System.Environment.MachineName;

            // Names of 21 characters or more are cut to their first 20. A 25-character name keeps
            // characters 0 to 19; a 20-character name is sent unchanged.
            if (deviceName.Length >= 21)
                deviceName = deviceName.Substring(0, 20);

            return SimpleBase64.Encode(deviceName);

        }

        /// <summary>
        /// post data to http
        /// </summary>
        /// <param name="rUrl"></param>
        /// <param name="dataStr"></param>
        /// <returns></returns>
        private string postData(string rUrl, string dataStr)
        {
            int Speed = 0;
			try
			{
				string rtnd="";
	            SimpleEncrypt se = new SimpleEncrypt();
				// When encryptedAPI is "1", the body is encrypted here and the reply is decrypted
				// before returning. lastActionLength then records the encrypted length.
				if(encryptedAPI == "1"){ dataStr = se.StringEncrypt(dataStr); }
				HttpWebRequest myRequest = (HttpWebRequest) WebRequest.Create (rUrl);
				if(dataStr.Length > 0)
				{ myRequest.Method = "POST"; }
				else
				{ myRequest.Method = "GET"; }

                // Each call stamps the local time into SystemTrayStatus as year/month/day
                // hour:minute:second without zero padding. It also reads UploadSpeedInKbps: an
                // absent value converts to 0, and a non-numeric one is caught and also gives 0.
                RegistryKey regEntry = Registry.CurrentUser.CreateSubKey(reg_prefix + "OBSAZA" + "\\" + "OmniStore" + "\\" + "YoStore");
				regEntry.SetValue("SystemTrayStatus", System.DateTime.Now.Year+"/"+System.DateTime.Now.Month+"/"+ System.DateTime.Now.Day + " " +System.DateTime.Now.Hour+":"+System.DateTime.Now.Minute+":"+System.DateTime.Now.Second);
					
				try
				{Speed = Convert.ToInt32((string)regEntry.GetValue("UploadSpeedInKbps"));}
				catch
				{Speed = 0;}
				regEntry.Close();
				regEntry = null;

				myRequest.Proxy = AldeRo.Preferences.Yostore.ProxySettings.proxy;

                // The cookie reports the previous request (its URL, end ticks, duration and
                // length), not this one.
                myRequest.Headers.Add("Cookie", "Cookie=OMNISTORE_VER=1_0;a=" + lastActionCommand + ";t=" + lastActionTime + ";d=" + lastActionDelta + ";l=" + lastActionLength + ";c=0;v=" + versionString + ";BRIVETIX_MANU=" + stringManufacturer + ";BRIVETIX_PROD=" + stringProductName + ";OS_VER=" + Convert.ToString(Environment.OSVersion.Version.Major) + " " + Convert.ToString(Environment.OSVersion.Version.Minor) + ";sid=" + SID);
                myRequest.Headers.Add("x-asc-sid", SID);
                myRequest.Headers.Add("x-asc-os-version", Convert.ToString(Environment.OSVersion.Version.Major) + "." + Convert.ToString(Environment.OSVersion.Version.Minor));
                myRequest.Headers.Add("x-asc-sid-version", versionString);


                myRequest.Headers.Add("x-asc-device-name", GetMachineName());
                myRequest.Headers.Add("x-asc-device-maker", stringManufacturer);
                myRequest.Headers.Add("x-asc-device-model", stringProductName);



				System.Text.UTF8Encoding encoding = new System.Text.UTF8Encoding();
				Stream sendStream;
				byte[] innerData = encoding.GetBytes(dataStr);
				myRequest.ContentLength = innerData.Length;

				sendStream = myRequest.GetRequestStream();
				
                // The upload is written in 1024-byte chunks with a sleep of 1000 / Speed ms after
                // each. Speed 4 gives 250 ms per chunk, about 4 KB per second, and a 2500-byte
                // body goes out as 1024, 1024 and 452 bytes. A Speed above 1000 makes the integer
                // sleep 0.
                if(Speed>0)
				{
					//以下用來 throttle bandwidth
					int cSpeed = Speed ;
					for(int index=0;index<innerData.Length;index=index+1024)
					{
						if(innerData.Length-index<1024){sendStream.Write(innerData, index, innerData.Length-index);}
						else{sendStream.Write(innerData, index, 1024);}
						Thread.Sleep(1000 / cSpeed);
					}
				}
				else
				{
					sendStream.Write(innerData, 0, innerData.Length);
				}
				sendStream.Close();
				// Timing starts after the upload, so lastActionDelta covers waiting for and
				// reading the reply, not sending.
				DateTime LastStart = System.DateTime.Now;

                
                    HttpWebResponse myResponse = (HttpWebResponse)myRequest.GetResponse();
                    StreamReader reader = new StreamReader(myResponse.GetResponseStream(), encoding);
                
			
				Char[] read = new Char[257];
				int count = reader.Read(read, 0, 256);
				while (count > 0)
				{
					String str = new String(read, 0, count);
					rtnd += str;
					count = reader.Read(read, 0, 256);
					str = null;
				}
				myResponse.Close();

				DateTime LastEnd = System.DateTime.Now;
				lastActionTime = LastEnd.Ticks;
                lastActionDelta = (long)(LastEnd - LastStart).TotalMilliseconds;

				lastActionCommand = rUrl;

				lastActionLength = dataStr.Length;

				if(encryptedAPI == "1"){ rtnd = se.StringDecrypt(rtnd); }

				encoding = null;
				reader = null;
				read = null;
				return rtnd;
			}
				
			catch
			{
				// Any failure (network, HTTP error status, registry) returns this fixed XML
				// instead of throwing; both callers then end with status "999".
				return "<status>999</status>";
			}
		}
        private static ILog Logger = LogManager.GetLogger("AAA");

    }
}
