/*
 * Tests reachability by downloading one page with WebClient, returning true on success and false
 * on a WebException, which is also written to the console. check probes a public website with the
 * default proxy settings. The checkServer overloads probe the service gateway, one through the
 * given proxy and one with no proxy.
 */
using System;
using System.Net;

namespace PanelForm.Com.Obsaza.Webstorage.Helper
{
    class CheckNetwork{

        public static bool check(){
            // Proxy is left unset, so the default system proxy applies; exceptions other than
            // WebException are not caught here.
            WebClient client = new WebClient();
            try{
                var result = client.DownloadString("http://www.google.com");
                return true;
            }
            catch (WebException e) {
                Console.WriteLine(e.Message);
                return false;
            }
        }

        public static bool checkServer(WebProxy proxy) {
            WebClient client = new WebClient();
            try
            {
                client.Proxy = proxy;
                var result = client.DownloadString("https://sp.storage-gateway.example/");
                return true;
            }
            catch (WebException e)
            {
                Console.WriteLine(e.Message);
                return false;
            }
        }

        public static bool checkServer()
        {
            // Assigning null to Proxy makes WebClient connect directly, skipping the system
            // default proxy.
            WebProxy proxy = null;
            WebClient client = new WebClient();
            try
            {
                client.Proxy = proxy;
                var result = client.DownloadString("https://sp.storage-gateway.example/");
                return true;
            }
            catch (WebException e)
            {
                Console.WriteLine(e.Message);
                return false;
            }
        }
    }
}
