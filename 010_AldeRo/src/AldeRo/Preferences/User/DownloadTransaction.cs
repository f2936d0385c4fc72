/*
 * Declares an empty internal class with no members or behavior.
 */
namespace AldeRo.Preferences.User
{
    class DownloadTransaction
    {
    }
}
