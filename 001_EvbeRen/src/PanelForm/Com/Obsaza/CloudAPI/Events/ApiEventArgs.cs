/*
 * Carries the parsed reply that BaseApi hands to its Completed handlers after each request.
 */
using System;
using PanelForm.Com.Obsaza.CloudAPI.Response;

namespace PanelForm.Com.Obsaza.CloudAPI.Events
{
    public class ApiEventArgs : EventArgs
    {
        public ApiResponse response;

        public ApiEventArgs(ApiResponse response)
        {
            this.response = response;
        }
    }
}
