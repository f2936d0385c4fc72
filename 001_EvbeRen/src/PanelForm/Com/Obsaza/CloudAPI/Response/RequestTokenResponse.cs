/*
 * Reply to ServiceGateway.requestToken; every field starts as an empty string and stays so unless
 * the reader sets it.
 */
namespace PanelForm.Com.Obsaza.CloudAPI.Response
{
    public class RequestTokenResponse : ApiResponse
    {
        public string contentStatus = "";
        public string Token = "";
        public string tokenexpiretime = "";
        public string Package = "";
        public string Inforelay = "";
        public string Webrelay = "";
        public string Searchserver = "";
    }
}
