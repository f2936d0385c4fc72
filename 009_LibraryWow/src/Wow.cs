/*
 * Wraps a singleton wake-on-WAN interface so a caller can probe the network adapter, register the
 * device with a remote server, and turn waking on or off, logging each outcome to a Windows event
 * log. Wow_Support must run first: it stores the detected adapter type in an instance field, and
 * Wow_Register, Wow_Enable and Wow_Disable all branch on that field. Registration also loads a
 * native board-info library on a worker thread, which fills static fields shared by every
 * instance. Each public method catches its own exceptions and, through a ret_point counter, logs
 * how far it got before failing.
 */
using System;
using System.Text;
using System.Runtime.InteropServices;
using LanvaBex;
using System.Diagnostics;
using System.Threading;

namespace LibraryWow
{
    public class Wow
    {
        /// <summary>
        /// Set only by Wow_Support; before that call it keeps the enum's default value, and the
        /// later methods compare against whatever it holds.
        /// </summary>
        WoWSupportedNICType type = new WoWSupportedNICType();
        EventLog myLog;

        /// <summary>
        /// Matches the exported board-info function, which writes wide-character text into four
        /// caller-allocated buffers for session, model, serial and manufacturer.
        /// </summary>
        private delegate bool GetWMI_MB_ModelName_Delegate([MarshalAs(UnmanagedType.LPWStr)] StringBuilder strSession,
            [MarshalAs(UnmanagedType.LPWStr)] StringBuilder strModelName,
            [MarshalAs(UnmanagedType.LPWStr)] StringBuilder strSerial,
            [MarshalAs(UnmanagedType.LPWStr)] StringBuilder strManufacture);

        
        [DllImport("kernel32.dll")]
        static extern IntPtr LoadLibrary(string dllName);

        [DllImport("kernel32.dll")]
        static extern IntPtr GetProcAddress(IntPtr hModule, string procName);

        /// <summary>
        /// Replaced by the out argument of EnableWoW in Wow_Enable, so the instance created here is
        /// only a starting value.
        /// </summary>
        RemoteWakeInfo wakeInfo = new RemoteWakeInfo();
        /// <summary>
        /// These static fields are filled by ThreadProc and so are shared by every Wow instance;
        /// each later board query overwrites them.
        /// </summary>
        private static string SESSION_ID = string.Empty;
        private static string MODEL_NAME = string.Empty;
        private static string SERIAL_NUMBER = string.Empty;
        private static string MANUFACTURE = string.Empty;
        private static string DEVICE_ID = string.Empty;
        private string SERVER_IP = string.Empty;
        private string SERVER_PORT = string.Empty;

        /// <summary>
        /// Event source creation needs administrative rights; any failure is swallowed and leaves
        /// myLog null, so nothing is logged.
        /// </summary>
        public Wow()
        {
            try
            {
                // The source is registered under the "Wow Log" log once; later constructions find
                // it and skip straight to opening the log.
                if (!EventLog.SourceExists("LibrayWow"))
                {
                    EventLog.CreateEventSource("LibrayWow", "Wow Log");
                }

                myLog = new EventLog("Wow Log");
                myLog.Source = "LibrayWow";
            }
            catch(Exception)
            {
            }
        }

        public struct Return_Wow_Support
        {
            public bool isSupport;
            public string SupportType;
        }

        public Return_Wow_Support Wow_Support(string ServerIP,string ServerPort)
        {
            Return_Wow_Support ret = new Return_Wow_Support();
            ret.isSupport = false;
            // ret_point marks the last step reached, so an error entry such as "Wow Support
            // err2:..." shows that CheckSupportWoW threw after InitWoW had succeeded.
            int ret_point = 0;
            try
            {
                ret_point = 1;
                CWoWFuncInterface.getInstance().InitWoW(ServerIP, ServerPort);

                ret_point = 2;
                // The result is kept in the type field as well as classified here, so later calls
                // on this instance act on it.
                type = CWoWFuncInterface.getInstance().CheckSupportWoW();

                ret_point = 3;
                if (type == WoWSupportedNICType.INTEL)
                {

                    ret_point = 4;
                    ret.isSupport = true;
                    ret.SupportType = "INTEL";
                    myLog?.WriteEntry("Wow Support Intel");
                }
                else if (type == WoWSupportedNICType.REALTEK)
                {
                    ret_point = 5;
                    ret.isSupport = true;
                    ret.SupportType = "REALTEK";
                    myLog?.WriteEntry("Wow Support Realtek");
                }
                else if (type == WoWSupportedNICType.ALL_SUPPORT)
                {
                    ret_point = 6;
                    ret.isSupport = true;
                    ret.SupportType = "ALL_SUPPORT";
                    myLog?.WriteEntry("Wow All Support");
                }
                else if (type == WoWSupportedNICType.SUPPORT_REALTEK_AND_INTEL_BUT_ISCT_EXIST)
                {
                    ret_point = 7;
                    ret.isSupport = false;
                    myLog?.WriteEntry("Wow Support Realtek and Intel, but ISCT exist");
                }
                else if (type == WoWSupportedNICType.SUPPORT_INTEL_BUT_ISCT_EXIST)
                {
                    ret_point = 8;
                    ret.isSupport = false;
                    myLog?.WriteEntry("Wow Support Intel, but ISCT exist");
                }
                else
                {
                    ret_point = 9;
                    ret.isSupport = false;
                    myLog?.WriteEntry("Wow No Support");
                }
                ret_point = 10;

            }
            catch (Exception ex)
            {
                // Logging itself can fail, so it is wrapped to keep the method from throwing.
                try
                {
                    myLog?.WriteEntry("Wow Support err" + ret_point.ToString() + ":" + ex.Message);
                }
                catch
                { 
                   
                }
            }
            // If logging throws after a branch set its fields, the classification is still
            // returned; a failing entry after INTEL still gives isSupport true and SupportType
            // "INTEL".
            return ret;
        }

        /// <summary>
        /// Only NONE is turned away here; ISCT-blocked types pass this check but set neither
        /// flag, so nothing is registered for them.
        /// </summary>
        public void Wow_Register(string UserID, string DevID)
        {
            int ret_point = 0;
            if (type == WoWSupportedNICType.NONE)
            {
                ret_point = 1;
                myLog?.WriteEntry("Wow No Support,Wow_Register exit!");
                return;
            }

            ret_point = 2;
            // Runs the native board query before registering; it blocks until the worker thread
            // ends, and its result is not checked.
            GetMBInfo();
            ret_point = 3;
            // DEVICE_ID is static, so the ID stored here is visible to every instance and is what
            // the REALTEK request sends.
            DEVICE_ID = DevID;
            ret_point = 4;
            string strUrl = string.Empty;
            ret_point = 5;
            bool isIntel = false;
            bool isRealtek = false;
            if (type == WoWSupportedNICType.INTEL)
            {
                ret_point = 6;
                isIntel = true;
            }
            else if (type == WoWSupportedNICType.REALTEK)
            {
                ret_point = 7;
                isRealtek = true;
            }
            else if (type == WoWSupportedNICType.ALL_SUPPORT)
            {
                // ALL_SUPPORT sets both flags, so the device is registered twice, once per adapter
                // kind, each request with its own type parameter.
                ret_point = 8;
                isIntel = true;
                isRealtek = true;
            }
            ret_point = 10;

            // Each adapter kind is registered in its own try block, so an exception in the INTEL
            // request still lets the REALTEK request run.
            try
            {
                ret_point = 11;
                if (isIntel)
                {
                    ret_point = 11;
                    // The request is the base registration query with type=intel appended; the
                    // method only logs the server's verdict and returns nothing to the caller.
                    strUrl = "http://203.0.113.10/wakeonwan/registerdevice?userid=" + UserID + "&deviceguid=" + DevID + "&type=intel";
                    ret_point = 12;
                    WoWServerReturnCode wowRet = CWoWFuncInterface.getInstance().RegisterWoWServer(strUrl);

                    ret_point = 13;
                    if (wowRet == WoWServerReturnCode.Return_OK)
                    {
                        myLog?.WriteEntry("Regist WoW OK!");    
                    }
                    else
                    {
                        myLog?.WriteEntry("Regist WoW fail...");    
                    }
                }
                ret_point = 14;

            }
            catch (Exception ex)
            {

                try
                {
                    myLog?.WriteEntry("Wow RegisterWoWServer intel err" + ret_point.ToString() + ":" + ex.Message);
                }
                catch
                {

                }
            }


            try
            {
                ret_point = 15;
                if (isRealtek)
                {
                    ret_point = 16;
                    strUrl = "http://203.0.113.10/wakeonwan/registerdevice?userid=" + UserID + "&deviceguid=" + DEVICE_ID + "&type=realtek";
                    ret_point = 17;
                    WoWServerReturnCode wowRet = CWoWFuncInterface.getInstance().RegisterWoWServer(strUrl);
                    // The NIC is written even when the server registration failed, and success is
                    // logged only if the server returned Return_OK and the NIC write returned
                    // WoW_OK.
                    BriveriaWoWReturnCode briveriaRet = CWoWFuncInterface.getInstance().SetWoWInfoToNiC();
                    ret_point = 18;
                    if (wowRet == WoWServerReturnCode.Return_OK && briveriaRet == BriveriaWoWReturnCode.WoW_OK)
                    {
                        myLog?.WriteEntry("Regist WoW OK!");
                    }
                    else
                    {
                        myLog?.WriteEntry("Regist WoW fail...");
                    }
                }

            }
            catch (Exception ex)
            {
                try
                {
                    myLog?.WriteEntry("Wow RegisterWoWServer realtek err" + ret_point.ToString() + ":" + ex.Message);
                }
                catch
                {

                }
            }
        }


        public bool Wow_Enable(string UserID, string DevID)
        {
            int ret_point = 0;
            if (type == WoWSupportedNICType.NONE)
            {
                ret_point = 1;
                myLog?.WriteEntry("Wow No Support,Wow_Enable exit!");
                return false;
            }
            ret_point = 2;
            try
            {
                ret_point = 3;
                // EnableWoW replaces wakeInfo through its out parameter; only on WoW_OK are its
                // fields recorded in the wake-info INI.
                if (CWoWFuncInterface.getInstance().EnableWoW(type, out wakeInfo) == BriveriaWoWReturnCode.WoW_OK)
                {
                    ret_point = 4;
                    // Four keys are written in turn; if a later step throws, the keys already
                    // written stay in the file and the method returns false.
                    IniHelper.writeWakeInfo("Device Name", wakeInfo.deviceName);

                    ret_point = 5;
                    // The stored URL comes from generUrl and so carries no type parameter, unlike
                    // the requests Wow_Register sends.
                    IniHelper.writeWakeInfo("Register URL", generUrl(UserID, DevID));

                    ret_point = 6;
                    IniHelper.writeWakeInfo("Session ID", wakeInfo.sessionId);

                    ret_point = 7;
                    // BitConverter gives hyphen-separated hex pairs, lowered here: bytes 0x0A,
                    // 0xFF become "0a-ff"; a null pattern throws and lands in the catch.
                    IniHelper.writeWakeInfo("Wake Patten", BitConverter.ToString(wakeInfo.wakePatten).ToLower());

                    ret_point = 8;
                    myLog?.WriteEntry("Enable ok!");
                    ret_point = 9;
                    return true;
                }
                ret_point = 10;
                myLog?.WriteEntry("Enable fail...");
                return false;
            }
            catch (Exception ex)
            {
                try
                {
                    myLog?.WriteEntry("Wow Enable err" + ret_point.ToString() + ":" + ex.Message);
                }
                catch
                { 
                
                }
                return false;
            }
        }

        /// <summary>
        /// Returns true when the adapter type is NONE, treating "nothing to disable" as
        /// success.
        /// </summary>
        public bool Wow_Disable()
        {
            if (type == WoWSupportedNICType.NONE)
            {
                myLog?.WriteEntry("Wow No Support,Wow_Disable exit!");
                return true;
            }

            try
            {
                // DisableWoW is called without the adapter type, unlike EnableWoW, and nothing is
                // removed from the wake-info INI.
                if (CWoWFuncInterface.getInstance().DisableWoW() == BriveriaWoWReturnCode.WoW_OK)
                {
                    myLog?.WriteEntry("Wow Disable OK!"); 					
                    return true;
                }
                myLog?.WriteEntry("Wow Disable fail...");
                return false;
            }
            catch (Exception ex)
            {
                try
                {
                    myLog?.WriteEntry("Wow Disable err:" + ex.Message);
                }
                catch
                { 
                
                }
                return false;
            }
        }

        /// <summary>
        /// Builds the registration query from the fixed base with only userid and deviceguid,
        /// inserted as given: userid "u1" and deviceid "d1" end the string with
        /// "userid=u1&amp;deviceguid=d1".
        /// </summary>
        private string generUrl(string userid, string deviceid)
        {
            var str = "";
            str = "http://203.0.113.10/wakeonwan/registerdevice?";

            str += "userid=" + userid;
            str += "&deviceguid=" + deviceid;

            return str;
        }

        /// <summary>
        /// The native call is made on a new thread, and Join makes the caller wait for it; a
        /// failure there (no board library) leaves the board info as it was instead of ending
        /// the process, as no caller's try block can catch it.
        /// </summary>
        private bool GetMBInfo()
        {
            Thread thread = new Thread(p => { try { ThreadProc(p); } catch (Exception) { } });
            thread.Start();
            thread.Join();
            
            // The result is true in every case, whether or not the native call succeeded.
            return true;
        }

        /// <summary>
        /// Runs on the worker thread from GetMBInfo: loads the board-info library by full path,
        /// calls its export, and copies the four strings into the static fields.
        /// </summary>
        private static void ThreadProc(Object param)
        {
            string pFilesX86 = System.Environment.GetEnvironmentVariable("PROGRAMFILES(X86)");
            // The PROGRAMFILES(X86) variable exists only on 64-bit Windows; when it is absent the
            // regular Program Files folder is used.
            string pFiles = pFilesX86 ?? System.Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles);
            string strDir = pFiles + "\\BRIVERIA\\BRIVERIARemoteWake\\";
            IntPtr pDll;
            string strName = strDir + "ASWMIUse.dll";
            pDll = LoadLibrary(strName);

            IntPtr pAddressOfFunctionToCall = GetProcAddress(pDll, "GetWMI_MB_ModelDetail");

            // When the export is not found, GetProcAddress returns zero and the conversion throws,
            // ending the thread inside the catch set up in GetMBInfo.
            GetWMI_MB_ModelName_Delegate test = (GetWMI_MB_ModelName_Delegate)Marshal.GetDelegateForFunctionPointer(pAddressOfFunctionToCall,
                typeof(GetWMI_MB_ModelName_Delegate));

            // Each buffer has room for 260 characters for the native side to write into; its bool
            // return is ignored.
            StringBuilder strSession = new StringBuilder(260);
            StringBuilder strModelName = new StringBuilder(260);
            StringBuilder strSerial = new StringBuilder(260);
            StringBuilder strManufacture = new StringBuilder(260);

            test(strSession, strModelName, strSerial, strManufacture);

            // The session text must parse as a GUID or the constructor throws before any static
            // field is assigned, leaving all four unchanged; "N" format drops the hyphens, so
            // 0f8fad5b-d9cb-469f-a165-70867728950e becomes 0f8fad5bd9cb469fa16570867728950e.
            Guid session = new Guid(strSession.ToString());
            SESSION_ID = session.ToString("N");
            MODEL_NAME = strModelName.ToString();
            SERIAL_NUMBER = strSerial.ToString();
            MANUFACTURE = strManufacture.ToString();
        }  
    }
}
