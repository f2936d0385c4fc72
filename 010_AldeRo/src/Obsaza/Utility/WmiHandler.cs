using System.Management;

namespace Obsaza.Utility
{
    /// <summary>
    /// Machine ids from WMI: the first disk drive's PNPDeviceID and the first ProcessorId, the
    /// same values the client's PC id is built from. Where WMI is not to be had, "".
    /// </summary>
    public static class WmiHandler
    {
        private static string First(string cls, string property)
        {
            try
            {
                using (ManagementObjectSearcher search = new ManagementObjectSearcher("SELECT " + property + " FROM " + cls))
                {
                    foreach (ManagementObject mo in search.Get())
                    {
                        string value = System.Convert.ToString(mo[property]);
                        if (!string.IsNullOrEmpty(value))
                        {
                            return value;
                        }
                    }
                }
            }
            catch
            {
            }
            return "";
        }

        public static string getPNPDeviceID()
        {
            return First("Win32_DiskDrive", "PNPDeviceID");
        }

        public static string getProcessorId()
        {
            return First("Win32_Processor", "ProcessorId");
        }
    }
}
