/*
 * Holds one earlier server command and appends it once to a cookie-style header string.
 * setLastCommandData records the command cut down to its last path segment, together with its
 * timing. AddLastCommandToHeader writes those values out and clears them.
 */
using System;


namespace RalvoRio.Yostore
{
	/// <summary>
	/// 檢查上個動作是什麼
	/// 這樣在發命令給server時才知道從哪裡來
	/// </summary>
	internal class LastCommandOP
	{
        public LastCommandOP()
		{
		}

        public void setLastCommandData(string inlastActionCommand, long inlastActionTime, long inlastActionDelta, long inlastActionLength)
        {
            //若使用query data時，必須將的抓出來
            try
            {
                //有的動作要把"/"去掉
                if (inlastActionCommand.EndsWith("/")) { inlastActionCommand = inlastActionCommand.Substring(0, inlastActionCommand.Length - 1); }
                //從最後一個"/"往後拿指令
                int indx = inlastActionCommand.LastIndexOf("/");
                //先判斷有無"?"

                if (inlastActionCommand.IndexOf("?") > -1)
                {
                    inlastActionCommand = inlastActionCommand.Substring(0, inlastActionCommand.LastIndexOf("?") - 1);
                    inlastActionCommand = inlastActionCommand.Substring(inlastActionCommand.LastIndexOf("/") + 1);
                }
                else if (inlastActionCommand.IndexOf("/") > 0)
                {
                    inlastActionCommand = inlastActionCommand.Substring(inlastActionCommand.LastIndexOf("/") + 1);
                }
            }
            catch
            {
            }

            lastActionCommand = inlastActionCommand;
            lastActionTime =inlastActionTime;
            lastActionDelta = inlastActionDelta;
            lastActionLength = inlastActionLength;

        }

		public string AddLastCommandToHeader(string inHeadStr)
		{
			string returnStr=inHeadStr;
			if(!returnStr.EndsWith(";")){returnStr+=";";}
			if(!string.IsNullOrEmpty(lastActionCommand))
			{
                // Appended only when a command is recorded, and then all four values are reset, so
                // each action reaches just one header. For example, "x=1" becomes
                // "x=1;a=requesttoken;t=...;d=120;l=300". With no command, only the ";" is added.
                returnStr = returnStr + "a=" + lastActionCommand + ";t=" + lastActionTime + ";d=" + lastActionDelta + ";l=" + lastActionLength;
                lastActionCommand = "";
                lastActionTime = 0;
                lastActionDelta = 0;
                lastActionLength = 0;

			}
			return returnStr;
		}


		private long lastActionTime;
		private long lastActionDelta;
		private long lastActionLength;

        private string lastActionCommand="";
	}
}
