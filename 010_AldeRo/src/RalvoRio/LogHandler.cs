/*
 * Sets up log4net and writes through four named loggers. The constructor puts the log folder under
 * the user's roaming application-data directory and loads the configuration. The loggers and
 * logpath are static, so every LogHandler shares them, and each new instance re-targets them all.
 * General messages go to one logger, tagged error events to another, and network history to a sync
 * or backup logger.
 */
using System;
using System.IO;
using log4net;
using log4net.Util;
using log4net.Config;

namespace RalvoRio
{
	public class LogHandler
	{
        public enum ErrorEvent_Type
        {
            LoginFail = 1,
            NetworkError = 2,
            ServerConnectError = 3,
            RiskFileSyncError = 4,
            VirusFileSyncError = 5
        };

        public static string logpath;
        private static ILog log;
        private static ILog log_Error;
        private static ILog log_net_Sync_A;
        private static ILog log_net_Backup_A;

        /// <summary>
        /// Gives logpath a default under the roaming application-data folder before any instance
        /// exists; the instance constructor replaces it.
        /// </summary>
        static LogHandler()
        {
            string vPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            logpath = vPath + Path.DirectorySeparatorChar + "BRIVERIA WebStorage" + Path.DirectorySeparatorChar;
        }

        public LogHandler(string ProductFullName)
		{
            string vPath = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
            logpath = vPath + Path.DirectorySeparatorChar + ProductFullName + Path.DirectorySeparatorChar;

			// Set before Configure so the configuration loaded on the next line can place its
			// files under logpath plus "Logs".
			log4net.GlobalContext.Properties["LogPath"] = logpath+"Logs";
            XmlConfigurator.Configure(new System.IO.FileInfo(System.Windows.Forms.Application.StartupPath + Path.DirectorySeparatorChar + "awsservice.config"));

			log = LogManager.GetLogger("AwsService");
			log_Error = LogManager.GetLogger("Errorlog");
            log_net_Sync_A = LogManager.GetLogger("Synclog");			
            log_net_Backup_A = LogManager.GetLogger("BackupLog");			
            debugLog("Info", "logpath: " + logpath + "Logs");
		}

		#region debug log
		public void debugLog(string type, string strLog)
		{
			try
			{
				if(strLog==null)
				{
					strLog="";
				}
								
				// Matching is case-sensitive, so only "ERROR" and "INFO" pick a level. Anything
				// else, such as the constructor's "Info", is logged at Info with the type in
				// front, e.g. "Info logpath: ...". Any exception, including a null logger when no
				// instance was built, is swallowed.
				switch(type)
				{
					case "ERROR":
					log.Error(strLog);
					break;
				
					case "INFO":
					log.Info(strLog);
					break;
				
					default:
					log.Info(type + " " + strLog);
					break;
				}
			}
			catch
			{
			}
		}
        public void Log_ErrorEvent(ErrorEvent_Type type, string strLog)
        {
            try
            {
                if (strLog == null)
                {
                    strLog = "";
                }

                switch (type)
                {
                    case ErrorEvent_Type.LoginFail:
                        log_Error.Error("LoginFail: " + strLog);
                        break;

                    case ErrorEvent_Type.NetworkError:
                        log_Error.Error("NetworkError: " + strLog);
                        break;

                    case ErrorEvent_Type.ServerConnectError:
                        log_Error.Error("ServerConnectError: " + strLog);
                        break;

                    case ErrorEvent_Type.RiskFileSyncError:
                        log_Error.Error("RiskFileSyncError: " + strLog);
                        break;

                    case ErrorEvent_Type.VirusFileSyncError:
                        log_Error.Error("VirusFileSyncError: " + strLog);
                        break;

                    // Reached only by values outside the enum; e.g. (ErrorEvent_Type)7 is written
                    // at Info as "ErrorEvent 7: text".
                    default:
                        log_Error.Info("ErrorEvent " + type + ": " + strLog);
                        break;
                }
            }
            catch
            {
            }
        }
		#endregion
		//net activity log
		public void addHistory(string log, string status, bool isBackup)
		{
			// Unlike the methods above there is no try/catch, so a logging failure reaches the
			// caller. Entries are written as "log status".
			if(isBackup)
          {log_net_Backup_A.Info(log + " " + status);}
       else
          {log_net_Sync_A.Info(log + " " + status);}
		}
	}
}
