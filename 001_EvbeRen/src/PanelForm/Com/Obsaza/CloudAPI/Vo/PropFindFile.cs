/*
 * Holds a file's id, size, type and state as strings, each defaulting to empty.
 */
namespace PanelForm.Com.Obsaza.CloudAPI.Vo
{
    public class PropFindFile
    {

        ///<summary>
        /// 共享檔案編號.
        ///</summary>
        public string id = "";

        public string size = "";

        public string type = "";

        public string state = "";

    }
}
