/*
 * Holds the service id and user state from a user-state reply; both start empty.
 */
namespace PanelForm.Com.Obsaza.CloudAPI.Response
{
    public class GetUserStateResponse : ApiResponse
    {
        public string serviceid = "";
        public string userstate = "";
    }
}
