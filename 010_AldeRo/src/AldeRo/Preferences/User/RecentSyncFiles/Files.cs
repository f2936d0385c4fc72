/*
 * Declares an empty internal class; nothing here holds any data.
 */
namespace AldeRo.Preferences.User.RecentSyncFiles
{
    class Files
    {
    }
}
