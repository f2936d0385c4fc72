/*
 * Sends the service-gateway and resend-registration requests to the configured service portal,
 * setting the reply parser before each send because the shared completion handler reads xReader.
 */
using PanelForm.Com.Obsaza.CloudAPI.Request;
using PanelForm.Com.Obsaza.CloudAPI.Sax;

namespace PanelForm.Com.Obsaza.CloudAPI.Service
{
    public class ServicePortal : BaseApi
    {
        /// <summary>
        /// Returns at once; the parsed reply comes later through the Completed event.
        /// </summary>
        public void requestServiceGateway(RequestServiceGatewayRequest request)
        {
            xReader = new RequestServiceGateway();
            send(ApiConfig.serviceportal, "/member/requestservicegateway/", request.toXml());
        }

        /// <summary>The reply carries only a status, which SetChangeSeq reads.</summary>
        public void resendRegisterMail(ResendRegisterMailRequest request)
        {
            xReader = new SetChangeSeq();
            send(ApiConfig.serviceportal, "/member/resendregistrationemail/", request.toXml());
        }
    }
}
