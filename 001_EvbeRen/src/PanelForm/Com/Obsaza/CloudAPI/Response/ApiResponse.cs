/*
 * Base of the parsed replies; Status starts as an empty string.
 */
namespace PanelForm.Com.Obsaza.CloudAPI.Response
{
    public class ApiResponse
    {
        public string Status = "";
    }
}
