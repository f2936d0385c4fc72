using System.Linq;

using System.Runtime.InteropServices;


namespace LanvaBex
{
    //Hold the data from dll file
    [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
    public struct NiCInfo
    {
        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
        public string AdapterName;

        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
        public string HardwareID;

        [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 260)]
        public string GUID;

        /// <summary>
        /// Holds a WoWSupportedNICType value as a raw int so that it keeps the native struct's
        /// field size.
        /// </summary>
        public int iNiCType;
    }

    public class RemoteWakeInfo
    {
        public string deviceName { get; set; }
        public string sessionId { get; set; }
        public byte[] wakePatten { get; set; }
        public string registerUrl { get; set; }

    }

    public enum BriveriaWoWReturnCode
    {
        /// <summary>
        /// 成功
        /// </summary>
        WoW_OK = 0,
        /// <summary>
        /// 失敗
        /// </summary>
        WoW_FAIL = -1,
        /// <summary>
        /// 參數有誤，通常是在網卡名稱或是 MAC 地址格式有異常
        /// </summary>
        BAD_PARAMETER = -2
    }

    /// <summary>
    /// Server codes are positive except CONET_SERVER_FIAL, which is -1 for a failure to reach the
    /// server.
    /// </summary>
    public enum WoWServerReturnCode
    {
        /// <summary>
        /// 成功
        /// </summary>
        Return_OK = 0,
        /// <summary>
        /// 不合法的用戶端
        /// </summary>
        Miss_ID = 111,
        /// <summary>
        /// 沒有正確設定 userId
        /// </summary>
        Verify_ID_FAIL = 101,
        /// <summary>
        /// 未知的錯誤。可能是訊息格式不正確，請檢查訊息，注意不要有換行字元，檢查 json 格式
        /// </summary>
        UNEXPECT_ERROR = 999,
        /// <summary>
        /// 無法連線到伺服器
        /// </summary>
        CONET_SERVER_FIAL = -1,
    }

    /// <summary>
    /// Values 3 and 4 mean the card is supported but the Intel lock feature is active.
    /// </summary>
    public enum WoWSupportedNICType
    {
        /// <summary>
        /// 不相容 Briveria 限定 Wake-on-WAN 功能
        /// </summary>
        NONE = -1,
        /// <summary>
        /// 全部支援
        /// </summary>
        ALL_SUPPORT = 0,
        /// <summary>
        /// Realtek 網卡
        /// </summary>
        REALTEK = 1,
        /// <summary>
        /// Intel 網卡
        /// </summary>
        INTEL = 2,
        /// <summary>
        /// 支援 Realtek 或是 Intel 網卡，但 Intel 汰偈鎖定功能開啟中
        /// </summary>
        SUPPORT_REALTEK_AND_INTEL_BUT_ISCT_EXIST = 3,
        /// <summary>
        /// 支援 Intel 網卡，但 Intel 汰偈鎖定功能開啟中
        /// </summary>
        SUPPORT_INTEL_BUT_ISCT_EXIST = 4
    }


}
