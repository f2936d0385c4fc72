/*
 * Sends the token and user-state requests to the configured service gateway, setting xReader first
 * because BaseApi's completion handler parses the reply with whatever reader it holds.
 */
using PanelForm.Com.Obsaza.CloudAPI.Request;
using PanelForm.Com.Obsaza.CloudAPI.Sax;

namespace PanelForm.Com.Obsaza.CloudAPI.Service
{
    public class ServiceGateway : BaseApi
    {
        public void requestToken(RequestTokenRequest request)
        {
            xReader = new RequestTokenSax();
            send(ApiConfig.ServiceGateway, "/member/requesttoken/", request.toXml());
        }

        public void getUserState(GetUserStateReguest request)
        {
            xReader = new GetUserStateSax();
            send(ApiConfig.ServiceGateway, "/member/getuserstate/", request.toXml());
        }
    }
}
