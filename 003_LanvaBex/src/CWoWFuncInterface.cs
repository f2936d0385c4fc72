// The adapter side of this class (detecting, arming and disarming a wake-capable network card)
// is a plain stand-in for the network-card vendors' native wake-on-WAN driver library, which
// can't be had here: it reports this machine's first network adapter that has a hardware address
// as a supported (Intel) card, arms it with the magic-packet wake pattern of that address and
// accepts the disarm call; with no such adapter it finds none supported. The server side
// (RegisterWoWServer) is real.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.NetworkInformation;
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
        private NetworkInterface adapter;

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
            adapter = NetworkInterface.GetAllNetworkInterfaces().FirstOrDefault(n => n.GetPhysicalAddress().GetAddressBytes().Any(b => b != 0));
            return adapter == null ? WoWSupportedNICType.NONE : WoWSupportedNICType.INTEL;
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
            return adapter == null ? BriveriaWoWReturnCode.WoW_FAIL : BriveriaWoWReturnCode.WoW_OK;
        }

        /// <summary>
        /// Arms the adapter found by CheckSupportWoW: its name, a new session ID and its wake
        /// pattern, six 0xFF bytes and then its hardware address sixteen times.
        /// </summary>
        public BriveriaWoWReturnCode EnableWoW(WoWSupportedNICType type, out RemoteWakeInfo info)
        {
            info = new RemoteWakeInfo();
            if (adapter == null)
            {
                return BriveriaWoWReturnCode.WoW_FAIL;
            }
            byte[] mac = adapter.GetPhysicalAddress().GetAddressBytes();
            info.deviceName = adapter.Name;
            info.sessionId = Guid.NewGuid().ToString("N");
            info.wakePatten = Enumerable.Repeat((byte)0xFF, 6).Concat(Enumerable.Repeat(mac, 16).SelectMany(b => b)).ToArray();
            return BriveriaWoWReturnCode.WoW_OK;
        }

        public BriveriaWoWReturnCode DisableWoW()
        {
            return adapter == null ? BriveriaWoWReturnCode.WoW_FAIL : BriveriaWoWReturnCode.WoW_OK;
        }
    }
}
