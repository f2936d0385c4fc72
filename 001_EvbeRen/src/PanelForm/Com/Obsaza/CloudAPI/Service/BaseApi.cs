using System;
using System.IO;
using System.Net;
using System.Text;
using PanelForm.Com.Obsaza.CloudAPI.Events;
using PanelForm.Com.Obsaza.CloudAPI.Response;
using PanelForm.Com.Obsaza.CloudAPI.Sax;

namespace PanelForm.Com.Obsaza.CloudAPI.Service
{
    /// <summary>
    /// Sends a request as a GET of host + path + "?xml=..." (http:// unless the host names its
    /// scheme) and parses the reply with xReader. A failed call or an unreadable reply is reported
    /// as status -999.
    /// </summary>
    public class BaseApi
    {
        public delegate void CompletedHandler(object sender, ApiEventArgs e);
        public event CompletedHandler Completed;

        protected BaseXmlReader xReader;
        protected WebClient wc = new WebClient();
        protected ApiResponse response;
        private WebProxy proxy;

        public BaseApi()
        {
            wc.OpenReadCompleted += new OpenReadCompletedEventHandler(wc_OpenReadCompleted);
        }

        public WebProxy Proxy
        {
            get { return proxy; }
            set
            {
                proxy = value;
                wc.Proxy = value;
            }
        }

        protected void send(string host, string path, string query)
        {
            wc.OpenReadAsync(new Uri((host.Contains("://") ? host : "http://" + host) + path + query));
        }

        private void wc_OpenReadCompleted(object sender, OpenReadCompletedEventArgs e)
        {
            try
            {
                using (Stream s = e.Result)
                {
                    response = xReader.getResponse(s);
                }
            }
            catch
            {
                response = xReader.getResponse(new MemoryStream(Encoding.UTF8.GetBytes("<status>-999</status>")));
            }
            if (Completed != null)
            {
                Completed(this, new ApiEventArgs(response));
            }
        }
    }
}
