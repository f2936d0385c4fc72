/*
 * Holds the values read from an account-information reply; each starts as an empty string, so a
 * value the reply lacks reads as "" rather than null.
 */
namespace PanelForm.Com.Obsaza.CloudAPI.Response
{
    public class AccountInfoResponse : ApiResponse
    {
        public string status = "";
        public string account = "";
        public string capacity = "";
        public string uploadbandwidth = "";
        public string downloadbandwidth = "";
        public string usedcapacity = "";
        public string freecapacity = "";
        public string expire = "";
    }
}
