/*
 * Chooses relay URLs for the info and web services from lists that callers fill. It keeps the
 * current choice and switches to a different entry once the matching failure flag is set. Both
 * properties follow the same rules, each with its own list, current value and flag.
 */
using System;
using System.Collections.Generic;


namespace RalvoRio.Yostore
{
    public class ServerURL
    {

        public string infoRelayURL
        {
            get
            {
                // With no current URL, a random entry is chosen and kept; an empty list leaves the
                // result empty, and a null list is caught. With a current URL and the failure flag
                // set, the flag is cleared and entries are drawn until one differs from the
                // current URL. For example, with three entries and the current one at index 1,
                // draws of 1 repeat until 0 or 2 comes up; a one-entry list keeps its entry.
                string returnString = ininfoRelayURL_now;
                //沒有過去的選項
                if (String.IsNullOrEmpty(returnString))
                {
                    try
                    {
                        //從ininfoRelayURL中挑一個
                        if (ininfoRelayURL.Count > 0)
                        {
                            // The seed is the current minute plus second plus millisecond, so it
                            // lies between 0 and 1117.
                            Random ro = new Random(DateTime.Now.Minute + DateTime.Now.Second + DateTime.Now.Millisecond);

                            returnString = ininfoRelayURL[ro.Next(0, ininfoRelayURL.Count)];

                            ininfoRelayURL_now = returnString;
                        }
                    }
                    catch { }

                }
                else if (ininfoRelayURL_lastConnFail)
                {
                    ininfoRelayURL_lastConnFail = false;

                    //必須不一樣
                    while (returnString == ininfoRelayURL_now)
                    {
                        if (ininfoRelayURL.Count <= 1)
                        {
                            //只剩一個可以選，就算重複也沒關係。
                            break;
                        }
                        Random ro = new Random(DateTime.Now.Minute + DateTime.Now.Second + DateTime.Now.Millisecond);

                        returnString = ininfoRelayURL[ro.Next(0, ininfoRelayURL.Count)];

                    }

                }

                // Reading the property stores the result as current, so later reads return it
                // until the failure flag is set again.
                ininfoRelayURL_now = returnString;
                return returnString;
            }
        }

        public string webRelayURL
        {
            get
            {
                // Same selection as infoRelayURL, over inwebRelayURL with its own flag and current
                // value.
                string returnString = inwebRelayURL_now;
                //沒有過去的選項
                if (String.IsNullOrEmpty(returnString))
                {
                    try
                    {
                        //從inwebRelayURL中挑一個
                        if (inwebRelayURL.Count > 0)
                        {
                            Random ro = new Random(DateTime.Now.Minute + DateTime.Now.Second + DateTime.Now.Millisecond);

                            returnString = inwebRelayURL[ro.Next(0, inwebRelayURL.Count)];

                            inwebRelayURL_now = returnString;
                        }
                    }
                    catch { }

                }
                else if (inwebRelayURL_lastConnFail)
                {
                    inwebRelayURL_lastConnFail = false;

                    //必須不一樣
                    while (returnString == inwebRelayURL_now)
                    {
                        if (inwebRelayURL.Count <= 1)
                        {
                            //只剩一個可以選，就算重複也沒關係。
                            break;
                        }
                        Random ro = new Random(DateTime.Now.Minute + DateTime.Now.Second + DateTime.Now.Millisecond);

                        returnString = inwebRelayURL[ro.Next(0, inwebRelayURL.Count)];

                    }

                }

                inwebRelayURL_now = returnString;
                return returnString;
            }
        }

        public string ServiceGatewayURL="";

        public List<string> ininfoRelayURL = new List<string>();
        public bool ininfoRelayURL_lastConnFail = false;
        public string ininfoRelayURL_now = "";

        public List<string> inwebRelayURL = new List<string>();
        public bool inwebRelayURL_lastConnFail = false;
        public string inwebRelayURL_now = "";
    }
}
