/*
 * Carries one PropFindFile, created along with the response, so propFindFile is not null unless a
 * caller assigns null.
 */
using PanelForm.Com.Obsaza.CloudAPI.Vo;

namespace PanelForm.Com.Obsaza.CloudAPI.Response
{
    public class PropFindResponse : ApiResponse
    {

        private PropFindFile _propFindFile = new PropFindFile();
        public PropFindFile propFindFile
        {
            get { return _propFindFile; }
            set { _propFindFile = value; }
        }
    }

}
