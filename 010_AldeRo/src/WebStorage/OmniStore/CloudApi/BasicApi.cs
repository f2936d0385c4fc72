/*
 * Higher-level operations built from ApiProxy calls on a shared ClientProfile. AAA must succeed
 * first: it finds the service gateway if needed, obtains a token, and stores the token, inforelay
 * and webrelay on the profile, which the browse, lookup, download and upload methods then read.
 * Browsing and lookups reshape ApiProxy replies, download is one direct GET, and upload chains
 * ApiProxy's init, resume and finish steps.
 */
using System;
using System.IO;
using System.Xml;
using System.Net;
using System.Xml.Serialization;

using Obsaza.Utility;
using WebStorage.OmniStore.CloudApi.Request;
using log4net;

using System.Net.Security;
using System.Security.Cryptography.X509Certificates;

namespace WebStorage.OmniStore.CloudApi
{
    class BasicApi
    {
        private const string CLSNAME = "BasicApi";

        private static ILog log = log4net.LogManager.GetLogger(CLSNAME);

        /// <summary>
        /// This WebClient is separate from the one in ApiProxy and is likewise rebuilt from the
        /// caller's profile on each call.
        /// </summary>
        private static WebClient wc = null;

        /// <summary>
        /// Returns true once the token and both relay addresses are stored. A null or malformed
        /// acquireToken reply throws when it is read and gives false.
        /// </summary>
        public static bool AAA(ClientProfile clientProfile)
        {
            XmlDocument xmlDoc = null;

            if (string.IsNullOrEmpty(clientProfile.servicegateway))
            {
                xmlDoc = ApiProxy.requestServiceGateway(clientProfile);

                try
                {
                    if (xmlDoc != null)
                    {
                        clientProfile.servicegateway = "https://" + xmlDoc.DocumentElement.SelectSingleNode("servicegateway").InnerText;
                    }
                    else
                    {
                        return false;
                    }
                }
                catch
                {
                    return false;
                }
                if (clientProfile.servicegateway == "")
                {
                    return false;
                }
            }

            try
            {
                xmlDoc = ApiProxy.acquireToken(clientProfile);
                var xmlRoot = xmlDoc.DocumentElement;

                clientProfile.token = xmlRoot.SelectSingleNode("token").InnerText;
                clientProfile.inforelay = "https://" + xmlRoot.SelectSingleNode("inforelay").InnerText;
                clientProfile.webrelay = "https://" + xmlRoot.SelectSingleNode("webrelay").InnerText;

                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Returns a two-slot array: [0] holds the browse/file nodes and [1] the browse/folder
        /// nodes. When the browse fails, the array is still returned with both slots null.
        /// </summary>
        public static XmlNodeList[] BrowseFolder(string FolderID, ClientProfile clientProfile)
        {
            XmlNodeList[] pattern = new XmlNodeList[2];
            XmlDocument outputXMLDoc = ApiProxy.FolderBrowse(FolderID, clientProfile);
            if (outputXMLDoc != null)
            {
                pattern[0] = outputXMLDoc.SelectNodes("/browse/file");
                pattern[1] = outputXMLDoc.SelectNodes("/browse/folder");
            }
            return pattern;
        }

        /// <summary>
        /// Looks up FName of any type and returns {type, id}. It returns {"", ""} when nothing is
        /// found, and null only when Propfind throws for a name that cannot be encoded.
        /// </summary>
        public static string[] getID(string FName, string parentFolderID, ClientProfile up)
        {
            string[] pattern = new string[] { "", "" };
            try
            {
                pattern = ApiProxy.Propfind(FName, parentFolderID, PropFindRequest.Type.unknown, up);
            }
            catch
            {
                return null;
            }
            return pattern;
        }

        /// <summary>
        /// Folder-only lookup that returns the id: "" when not found, null for a name Propfind
        /// rejects.
        /// </summary>
        public static string getFolderID(string FolderName, string parentFolderID, ClientProfile up)
        {
            string[] idType = new string[] { "", "" };
            try
            {
                idType = ApiProxy.Propfind(FolderName, parentFolderID, PropFindRequest.Type.folder, up);
            }
            catch
            {
                return null;
            }

            return idType[1];
        }

        /// <summary>
        /// Downloads straight to the given path, overwriting an existing file. It returns false on
        /// failure, and the relay, sid and fileid are logged.
        /// </summary>
        public static bool downloadAFile(ClientProfile clientProfile, string fileid, string savedFullPath)
        {
            bool pattern = false;

            wc = ApiProxy.GetWebClient(clientProfile);

            try
            {
                // The token is part of the URL path, with the sid as dis and the file id as fi.
                wc.DownloadFile(clientProfile.webrelay + "/webrelay/directdownload/" + clientProfile.token + "/?dis=" + clientProfile.sid + "&fi=" + fileid, savedFullPath);
                log.Info("Download OK: File Name: " + savedFullPath + " for:" + clientProfile.asusid);
                pattern = true;
            }
            catch (Exception ex)
            {
                try

                {

                    log.Error(clientProfile.webrelay + "/webrelay/directdownload/" + "/?dis=" + clientProfile.sid + "&fi=" + fileid);
                }
                catch (Exception exc)
                {
                    log.Error(exc.StackTrace);
                }
                log.Error(ex.StackTrace);
            }

            return pattern;
        }

        /// <summary>
        /// Returns true when the upload completes, or when InitUpload reports an existing fileid;
        /// it returns false if any step fails. The checksum from InitUpload is passed unchanged to
        /// FinishUpload.
        /// </summary>
        public static bool uploadAFile(ClientProfile userProfile, string parent, FileInfo fileInfo)
        {
            wc = ApiProxy.GetWebClient(userProfile);
            bool result = false;
            string transactionID;
            string lastCheckSum;
            string fileid;
            if (ApiProxy.InitUpload(userProfile, parent, fileInfo, out transactionID, out lastCheckSum, out fileid))
            {
                if(string.IsNullOrEmpty(fileid))
                {
                    //service will return fileid if same file with same checksum existed
                    if (ApiProxy.ResumeUpload(userProfile, fileInfo, transactionID))
                    {
                        if (ApiProxy.FinishUpload(userProfile, transactionID, lastCheckSum))
                        {
                            result = true;
                        }
                    }
                }
                else
                {
                    result = true;
                }
            }
            return result;
        }
    }
}
