/*
 * Fetches account information from the service gateway and reports the result through the
 * Completed and Error events. requestAccountInfo only starts an asynchronous read through the
 * inherited wc client, with the request's XML placed in the URL. getAccountInfo builds its own
 * XML, sends it synchronously through postData and parses the reply with AccountInfoSax before
 * raising Completed. postData encrypts the body with SimpleEncrypt's default key, sends it with
 * cookies and the inherited Proxy, and decrypts the reply with that same key. Both request methods
 * assign the inherited xReader field.
 */
using PanelForm.Com.Obsaza.CloudAPI.Request;
using PanelForm.Com.Obsaza.CloudAPI.Service;
using PanelForm.Com.Obsaza.CloudAPI.Sax;
using PanelForm.Com.Obsaza.CloudAPI.Events;
using System;
using System.Text;
using System.IO;
using PanelForm.Com.Obsaza.CloudAPI.Cloudware;
using PanelForm.Com.Obsaza.Webstorage.Model;
using Obsaza.Utility;
using System.Net;
using PanelForm.Com.Obsaza.Webstorage.Helper;
using System.Windows.Forms;
using Microsoft.Win32;

namespace PanelForm.Com.Obsaza.CloudAPI.Service
{
    public class GetAccountInfo : BaseApi
    {


        public delegate void CompletedHandler(object sender, ApiEventArgs e);
        /// <summary>
        /// getAccountInfo raises Completed without a null check, so a handler must be attached
        /// first; without one, the resulting exception is caught and reported through Error
        /// instead.
        /// </summary>
        public event GetAccountInfo.CompletedHandler Completed;

        public delegate void ErrorHandler(object sender);
        public event GetAccountInfo.ErrorHandler Error;


  
        /// <summary>
        /// Only starts the read; no response is parsed here. If OpenReadAsync throws, Error is
        /// invoked directly, which needs a subscriber.
        /// </summary>
        public void requestAccountInfo(AccountInfoRequest request)
        {
            string sendRequest = request.toXml();
            xReader = new AccountInfoSax();
            try
            {
                wc.OpenReadAsync(new Uri(ApiConfig.approxy + ApiConfig.ServiceGateway + "/member/getinfo/" + sendRequest));
            }
            catch
            {
                Error(this);
            }
        }

        public void getAccountInfo(AccountInfoRequest request)
        {          
           
            string strurlPrefix = "http://" + PanelForm.Com.Obsaza.CloudAPI.ApiConfig.ServiceGateway;
            
            string xmlData;
            string orgResultStr;
           
            xReader = new AccountInfoSax();
              try 
            {
                if (strurlPrefix == "") return;
                // Token and user id are concatenated into the XML as they are, so they must be
                // plain text that keeps the document well formed.
                xmlData = "<getinfo><token>" + ApiConfig.Token + "</token><userid>" + PanelConfig.Userid + "</userid><time>2008/1/1</time></getinfo>";
                // postData hands back reply text that is already decrypted, or an empty string on
                // any failure.
                orgResultStr = postData(strurlPrefix + "/member/getinfo/", xmlData, true);

                // The text is re-encoded as UTF-8 so that the parser can read it as a stream.
                byte[] loginBuffer = System.Text.Encoding.UTF8.GetBytes(orgResultStr);
                System.IO.MemoryStream ms = new System.IO.MemoryStream(loginBuffer);

                response = xReader.getResponse(ms);
                
                Completed(this, new ApiEventArgs(response));
            }
            catch
            {
                if (Error != null) Error(this);
            }
        }


        /// <summary>
        /// Encrypts dataStr, sends it, reads the whole reply and decrypts it; both web and other
        /// exceptions are logged with their stack trace and produce an empty string.
        /// </summary>
        public string postData(string rUrl, string dataStr, bool isBackup)
        {
          
            
            string retValue = "";

          
            retValue = "";
            try
            {
                dataStr = SimpleEncrypt.StringEncrypt(dataStr); 
                System.Net.WebRequest req = System.Net.WebRequest.Create(rUrl);

                req.Proxy = Proxy;

                //cookies
                req.Headers.Add("Cookie", "Cookie=OMNISTORE_VER=1_0;c=0;v=" + ApiConfig.version + ";OS_VER=" + System.Convert.ToString(System.Environment.OSVersion.Version.Major) + " " + System.Convert.ToString(System.Environment.OSVersion.Version.Minor) + ";sid=" + ApiConfig.sid);
                // An empty encrypted body, which is what StringEncrypt returns when it fails,
                // selects GET.
                if (dataStr.Length > 0)
                    req.Method = "POST";
                else
                    req.Method = "GET";

                // Each call stamps the local time into a per-user registry value with no zero
                // padding; for example, 9:05:03 is written as 9:5:3.
                RegistryKey registryKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(@"Software\OBSAZA\OmniStore\YoStore");
                registryKey.SetValue("SystemTrayStatus", DateTime.Now.Year+ "/" + DateTime.Now.Month + "/" + DateTime.Now.Day + " " + DateTime.Now.Hour + ":" + DateTime.Now.Minute + ":" + DateTime.Now.Second);

                UTF8Encoding encoding_UTF8 = new UTF8Encoding();
                Byte[] byteArray = encoding_UTF8.GetBytes(dataStr);

                // The UTF-8 byte count equals the character count here, because Base64 text is
                // ASCII.
                req.ContentLength = byteArray.Length;
                DateTime post1 = DateTime.Now;
                Stream requestStream = req.GetRequestStream();
                requestStream.Write(byteArray, 0, byteArray.Length);
                requestStream.Close();

                System.Net.WebResponse response = req.GetResponse();

                StreamReader sr = new StreamReader(response.GetResponseStream(), encoding_UTF8);
                // The reply is read in chunks of up to 256 characters until Read returns 0; the
                // array has one extra slot that is never filled.
                char[] cc = new char[256 + 1];
                int cnt = sr.Read(cc, 0, 256);
                while (cnt > 0)
                {
                    String ss = new String(cc, 0, cnt);
                    retValue = retValue + ss;
                    cnt = sr.Read(cc, 0, 256);
                    ss = null;
                }

                response.Close();
              
                // The reply is decrypted with the default key; a reply that is not valid Base64
                // comes back as an empty string.
                retValue = SimpleEncrypt.StringDecrypt(retValue);
                

                encoding_UTF8 = null;
                sr.Close();
                sr = null;
                cc = null;

            }
            catch (System.Net.WebException webEx)
            {
                System.Console.WriteLine(webEx.Message + " " + webEx.StackTrace);
                return "";
            }
            catch (System.Exception ex)
            {
                System.Console.WriteLine(ex.Message + " " + ex.StackTrace);
                return "";
            }
          
            return retValue;
        }



    }
    

}
