/*
 * Checks for running processes and ends them by process name, the executable's name without its
 * extension.
 */
using System.Diagnostics;

namespace PanelForm.Com.Obsaza.Webstorage.Controller
{
    class KillProcess
    {
        public static bool findProcessByName(string name)
        {
            return Process.GetProcessesByName(name).Length > 0;
        }

        public static void killProcessByName(string name)
        {
            foreach (Process p in Process.GetProcessesByName(name))
            {
                try
                {
                    // A process that has already exited or cannot be ended is skipped, so the rest
                    // are still tried.
                    p.Kill();
                }
                catch
                {
                }
            }
        }
    }
}
