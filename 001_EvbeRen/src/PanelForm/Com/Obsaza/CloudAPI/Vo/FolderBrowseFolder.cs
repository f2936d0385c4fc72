/*
 * An empty class: it declares no fields or methods.
 */
namespace PanelForm.Com.Obsaza.CloudAPI.Vo
{
    public class FolderBrowseFolder
    {
    }
}
