/*
 * Adds a Time string, null until assigned; the SetChangeSeq parser sets only the inherited Status.
 */
namespace PanelForm.Com.Obsaza.CloudAPI.Response
{
    public class SetChangeSeqResponse : ApiResponse
    {
        private string _time;
        public string Time
        {
            get { return _time; }
            set { _time = value; }
        }
    }
}
