namespace Obsaza.Utility
{
    /// <summary>
    /// What the cloud API helpers know of one signed-in client: the hosts the server hands out,
    /// the account and the session values sent with each call.
    /// </summary>
    public class ClientProfile
    {
        public string serviceportal;
        public string servicegateway;
        public string inforelay;
        public string webrelay;
        public string asusid;
        public string hashedPwd;
        public string symmPassword;
        public string progkey;
        public string token;
        public string lastToken;
        public string sid;
        public string version;
        public string cookie;
        public string authorization;
    }
}
