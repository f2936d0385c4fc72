/*
 * Moves panel settings between storage and XML documents. getAppDataByIni scans the panel folder
 * for .ini files and returns their index, title and localized info as XML. It also fills the
 * caller's list with each application's executable name. getProxyDataByReg reads version,
 * language, bandwidth and proxy values from the registry into a proxy document, and
 * saveProxyDataToReg writes that same shape back. getWebProxy builds a WebProxy from the stored
 * values and sets the process-wide Expect100Continue flag to match. Errors are logged to the
 * console and yield an empty XmlDocument or a null proxy.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.IO;
using PanelForm.Com.Obsaza.CloudAPI.Cloudware;
using Obsaza.Utility;
using System.Xml;
using PanelForm.Com.Obsaza.Webstorage.Controller;
using PanelForm.Com.Obsaza.Webstorage.Helper;
using System.Net;

namespace PanelForm.Com.Obsaza.Webstorage.Model
{
    class AppDataHandler
    {
        public static XmlDocument getAppDataByIni(List<string> appList)
        {
            try
            {
                // The folder is created when missing, so GetFiles always has a directory to list;
                // a new folder yields a document holding only the path element.
                if (!Directory.Exists(PanelConfig.panelPath)) {
                    Directory.CreateDirectory(PanelConfig.panelPath);
                }
                DirectoryInfo DirInfo = new DirectoryInfo(PanelConfig.panelPath);
                FileInfo[] files = DirInfo.GetFiles();
                
                //製作response string xml
                XmlDocument response_doc = new XmlDocument();
                response_doc.LoadXml("<ini/>");
                //add path
                XmlElement pathElement = response_doc.CreateElement("path");
                pathElement.InnerText = PanelConfig.panelPath;
                response_doc.DocumentElement.AppendChild(pathElement);
                Tini tini = new Tini();
                // The extension test lowercases first, so App.INI also matches; all other files
                // are skipped.
                foreach (FileInfo file in files ) {
                    if (file.Extension.ToLower() == ".ini") {
                        XmlElement xmlItem = response_doc.CreateElement("item");
                        // Keys absent from the file come back as null from the Hashtable indexer
                        // rather than throwing.
                        Hashtable iniData = tini.getKeyValue(file.FullName);

                        string index = (string)iniData["Index"];
                        string title = (string)iniData["ApName"];
                        // Info comes from the key "Ap_" plus the current PanelConfig.Lang, and
                        // falls back to Ap_en-us when that key is missing or empty.
                        string info = (string)iniData["Ap_" + PanelConfig.Lang]; //note:: ini data no Ap_Lang
                        if (string.IsNullOrEmpty(info)) {
                            info = (string)iniData["Ap_en-us"];
                        }
                        string appName = (string)iniData["ApExeName"];

                        XmlElement xmlIndex = response_doc.CreateElement("index");
                        xmlIndex.InnerText = index;
                        xmlItem.AppendChild(xmlIndex);
                        XmlElement xmlTitle = response_doc.CreateElement("title");
                        xmlTitle.InnerText = title;
                        xmlItem.AppendChild(xmlTitle );
                        XmlElement xmlInfo  = response_doc.CreateElement("info");
                        xmlInfo.InnerText = info;
                        xmlItem.AppendChild(xmlInfo);

                        // Names are added in the same order as the item elements, so the nth list
                        // entry matches the nth item; a missing ApExeName is added as null.
                        appList.Add(appName);
                        response_doc.DocumentElement.AppendChild(xmlItem);                        
                    }
                }

                return response_doc;

               
            }
            catch (Exception e)
            {
                // On failure the caller gets a document with no root element, and appList may
                // already hold names added before the error.
                Console.WriteLine("The process failed: {0}", e.ToString());
                return new XmlDocument();
            }
        }

        public static XmlDocument getProxyDataByReg()
        {
            try
            { 
                //製作response string xml
                XmlDocument response_doc = new XmlDocument();
                response_doc.LoadXml("<proxy/>");
                //Add version
                XmlElement version = response_doc.CreateElement("version");
                version.InnerText = PanelRegistry.getInstance().getLocalMachineValue("Version") != "" ? PanelRegistry.getInstance().getLocalMachineValue("Version") : "";
                response_doc.DocumentElement.AppendChild(version);
                //Add lang
                XmlElement xmlLang = response_doc.CreateElement("lang");
                // Falls back to PanelConfig.Lang when no UserLanguage value is stored.
                xmlLang.InnerText = PanelRegistry.getInstance().getRegitryValue("UserLanguage") != "" ? PanelRegistry.getInstance().getRegitryValue("UserLanguage") : PanelConfig.Lang;
                response_doc.DocumentElement.AppendChild(xmlLang);
               
                //Add bandwidth 
                XmlElement xmlBandwidth = response_doc.CreateElement("bandwidth");
                string UploadSpeedInKbps = PanelRegistry.getInstance().getRegitryValue("UploadSpeedInKbps");
                int uploadValue;

                if (UploadSpeedInKbps != "")
                {
                    // The stored value is multiplied by 8 for the document, so 100 becomes 800;
                    // ToInt16 throws on non-numeric text or text outside -32768 to 32767, and that
                    // exception lands in the catch.
                    uploadValue = Convert.ToInt16(UploadSpeedInKbps) * 8;
                }
                else
                {
                    //defaut bandwidth
                    uploadValue = 2000;
                }

                //max band
                if (uploadValue > 2000) { uploadValue = 2000; }

                // Values are capped at 2000 before this point, so a stored 300 gives 2400 and is
                // written as 2000.
                xmlBandwidth.InnerText = uploadValue.ToString();
                response_doc.DocumentElement.AppendChild(xmlBandwidth);
               
                //Add proxy
                XmlElement xmlProxy = response_doc.CreateElement("proxy");
                // The raw UseProxy value goes into the used attribute; getWebProxy reads Y as the
                // stored address, A as auto detection and any other value as no proxy.
                xmlProxy.SetAttribute("used", PanelRegistry.getInstance().getRegitryValue("UseProxy"));
                response_doc.DocumentElement.AppendChild(xmlProxy);

                XmlElement xmlHttp = response_doc.CreateElement("http");
                xmlHttp.InnerText = PanelRegistry.getInstance().getRegitryValue("ProxyUrl");
                xmlProxy.AppendChild(xmlHttp);
                XmlElement xmlPort = response_doc.CreateElement("port");
                xmlPort.InnerText = PanelRegistry.getInstance().getRegitryValue("ProxyPort");
                xmlProxy.AppendChild(xmlPort);
                XmlElement xmlName = response_doc.CreateElement("name");
                xmlName.InnerText = PanelRegistry.getInstance().getRegitryValue("ProxyUID");
                xmlProxy.AppendChild(xmlName);
                XmlElement xmlPassword = response_doc.CreateElement("password");
                xmlPassword.InnerText = PanelRegistry.getInstance().getRegitryValue("ProxyPassword");
                xmlProxy.AppendChild(xmlPassword);

                return response_doc;


            }
            catch (Exception e)
            {
                Console.WriteLine("The process failed: {0}", e.ToString());
                return new XmlDocument();
            }
        }
        /// <summary>
        /// Expects the shape that getProxyDataByReg produces; only the lang, bandwidth and proxy
        /// children are written back, and version and any other names are ignored.
        /// </summary>
        public static void saveProxyDataToReg(string xml) {
            try
            {
                XmlDocument ie_doc = new XmlDocument();
                // With no resolver, external resources referenced by the XML are not fetched while
                // it loads.
                ie_doc.XmlResolver = null;
                ie_doc.LoadXml(xml);
                // FirstChild is treated as the root, so the input must begin directly with the
                // root element; a leading XML declaration has no children and leaves nothing
                // saved.
                XmlNode rootNode = ie_doc.FirstChild;

                if (rootNode.HasChildNodes)
                {
                    foreach (XmlNode childNode in rootNode.ChildNodes)
                    {
                        switch (childNode.Name)
                        {
                            case "lang":
                                PanelRegistry.getInstance().setRegitryValue("UserLanguage", childNode.InnerText);
                                break;
                            case "bandwidth":
                                // Reverses the multiply by 8 on the read side: 800 saves as 100, a
                                // capped 2000 saves as 250, and 20 gives 2.5, which Math.Round
                                // rounds to the even value 2.
                                double UploadSpeedInKbps = Math.Round(Convert.ToDouble(childNode.InnerText) / 8);
                                PanelRegistry.getInstance().setRegitryValue("UploadSpeedInKbps", UploadSpeedInKbps.ToString());
                                break;
                            case "proxy":
                                // A proxy element must carry the used attribute; without it this
                                // line throws, and the catch ends the loop, so no later values are
                                // saved.
                                string useProxy = childNode.Attributes["used"].Value;
                                PanelRegistry.getInstance().setRegitryValue("UseProxy", useProxy);
                                foreach (XmlNode childNode2 in childNode.ChildNodes)
                                {
                                    switch (childNode2.Name)
                                    {
                                        case "http":
                                            PanelRegistry.getInstance().setRegitryValue("ProxyUrl", childNode2.InnerText);
                                            break;
                                        case "port":
                                            PanelRegistry.getInstance().setRegitryValue("ProxyPort", childNode2.InnerText);
                                            break;
                                        case "name":
                                            PanelRegistry.getInstance().setRegitryValue("ProxyUID", childNode2.InnerText);
                                            break;
                                        case "password":
                                            PanelRegistry.getInstance().setRegitryValue("ProxyPassword", childNode2.InnerText);
                                            break;
                                            
                                    }
                                }
                                break;
                        }
                    }
                }
            }
            catch (Exception e)
            {
                Console.WriteLine("The process failed: {0}", e.ToString());
            }
        }
        /// <summary>
        /// Returns the proxy the stored settings describe, or null for a direct connection.
        /// </summary>
        public static WebProxy getWebProxy()
        {
            string useProxy;
            string proxyUID;
            string proxyPWD;
            string proxyHTTP;
            string proxyPort;
            string proxyDomain = "";
            try
            {
                useProxy = PanelRegistry.getInstance().getRegitryValue("UseProxy");
                proxyUID = PanelRegistry.getInstance().getRegitryValue("ProxyUID");
                int pos = proxyUID.IndexOf("\\");

                if (pos >= 0)
                {
                    string[] userInfo = proxyUID.Split('\\');    
                    proxyDomain = userInfo[0];
                    proxyUID = userInfo[1];
                }

                proxyPWD = PanelRegistry.getInstance().getRegitryValue("ProxyPassword");
                proxyHTTP = PanelRegistry.getInstance().getRegitryValue("ProxyUrl");
                proxyPort = PanelRegistry.getInstance().getRegitryValue("ProxyPort");
            }
            catch (Exception e)
            {
                Console.WriteLine(e.Message);
                // Any failure while reading the registry falls back to no proxy.
                useProxy = "N";
                proxyUID = "";
                proxyPWD = "";
                proxyHTTP = "";
                proxyPort = "";
                proxyDomain = "";
            }

            WebProxy proxyServer = null;
            try
            {
                if (useProxy == "Y")
                {

                    if (proxyHTTP.Length > 0)
                    {
                        string proxyURI = "http://" + proxyHTTP + ":" + proxyPort + "/";
                        proxyServer = new WebProxy(new Uri(proxyURI));

                        // Credentials are attached only when a user name is stored; the password
                        // may be empty.
                        if (proxyUID.Length > 0)
                        {
                            NetworkCredential proxyCredential = new NetworkCredential(proxyUID, proxyPWD);
                            if (proxyDomain.Length > 0)
                            {
                                proxyCredential.Domain = proxyDomain;
                            }
                            proxyServer.Credentials = proxyCredential;
                        }
                    }
                    else
                    {
                        proxyServer = null;
                    }
                }
                else if (useProxy == "A")
                {
                    // With A, the registry helper's auto-detected proxy is used, and it may be
                    // null.
                    proxyServer = PanelRegistry.getInstance().getAutoDetectProxyServer();
                }
                else
                {
                    proxyServer = null;
                }
            }
            catch
            {
                proxyServer = null;
            }

            // ServicePointManager settings apply to the whole process, so each call resets
            // Expect100Continue for all later requests: on when there is no proxy, off when there
            // is one.
            if (proxyServer == null)
            {
                ServicePointManager.Expect100Continue = true;
            }
            else
            {
                ServicePointManager.Expect100Continue = false;
            }

            return proxyServer;
        }
    }
}
