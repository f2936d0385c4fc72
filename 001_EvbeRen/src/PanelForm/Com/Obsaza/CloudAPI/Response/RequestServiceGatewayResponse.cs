/*
 * Reply to ServicePortal.requestServiceGateway; its fields start as empty strings.
 */
namespace PanelForm.Com.Obsaza.CloudAPI.Response
{
    public class RequestServiceGatewayResponse : ApiResponse
    {
        public string Servicegateway = "";
    }
}
