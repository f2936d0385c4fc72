namespace AldeRo.Preferences.User
{
    /// <summary>
    /// 用來判斷是否重新作同步，已刪除
    /// </summary>
    class UserSyncFolder
    {
    }
}
