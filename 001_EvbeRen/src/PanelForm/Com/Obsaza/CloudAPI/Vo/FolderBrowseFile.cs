using System;

namespace PanelForm.Com.Obsaza.CloudAPI.Vo
{
    /// <summary>
    /// Extends the folder record with an infection flag, head version and size text.
    /// </summary>
    public class FolderBrowseFile : FolderBrowseFolder
    {
        public bool isinfected;
        public int headversion;
        public String size = "";
    }
}
