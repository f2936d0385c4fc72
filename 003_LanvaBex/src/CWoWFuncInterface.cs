// The adapter side of this class (detecting, arming and disarming a wake-capable network card)
// is a plain stand-in for the network-card vendors' native wake-on-WAN driver library, which
// can't be had here: it finds no supported adapter. The server side (RegisterWoWServer) is real.
using System;
using System.IO;
using System.Net;
using System.Text.RegularExpressions;

namespace LanvaBex
{
    /// <summary>
    /// One instance per process; InitWoW sets the registration server that RegisterWoWServer
    /// sends to.
    /// </summary>
    public class CWoWFuncInterface
    {
        private static readonly CWoWFuncInterface instance = new CWoWFuncInterface();
        private string serverIP = string.Empty;
        private string serverPort = string.Empty;

        public static CWoWFuncInterface getInstance()
        {
            return instance;
        }

        public void InitWoW(string ip, string port)
        {
            serverIP = ip;
            serverPort = port;
        }

        public WoWSupportedNICType CheckSupportWoW()
        {
            return WoWSupportedNICType.NONE;
        }

        /// <summary>
        /// Sends the registration request's path and query to the server set by InitWoW, signed
        /// with the HMAC-SHA1 header, and returns the status code of its JSON answer.
        /// </summary>
        public WoWServerReturnCode RegisterWoWServer(string url)
        {
            try
            {
                var target = new UriBuilder(url) { Host = serverIP, Port = int.Parse(serverPort) };
                var request = (HttpWebRequest)WebRequest.Create(target.Uri);
                request.Headers.Add("Authorization", Crypto.MakeAuthorizeData());
                string body;
                using (var response = request.GetResponse())
                using (var reader = new StreamReader(response.GetResponseStream()))
                {
                    body = reader.ReadToEnd();
                }
                Match m = Regex.Match(body, "\"status\"\\s*:\\s*\"?(-?\\d+)");
                if (m.Success && Enum.IsDefined(typeof(WoWServerReturnCode), int.Parse(m.Groups[1].Value)))
                {
                    return (WoWServerReturnCode)int.Parse(m.Groups[1].Value);
                }
                return WoWServerReturnCode.UNEXPECT_ERROR;
            }
            catch (WebException)
            {
                return WoWServerReturnCode.CONET_SERVER_FIAL;
            }
        }

        public BriveriaWoWReturnCode SetWoWInfoToNiC()
        {
            return BriveriaWoWReturnCode.WoW_FAIL;
        }

        public BriveriaWoWReturnCode EnableWoW(WoWSupportedNICType type, out RemoteWakeInfo info)
        {
            info = new RemoteWakeInfo();
            return BriveriaWoWReturnCode.WoW_FAIL;
        }

        public BriveriaWoWReturnCode DisableWoW()
        {
            return BriveriaWoWReturnCode.WoW_FAIL;
        }
    }
}
