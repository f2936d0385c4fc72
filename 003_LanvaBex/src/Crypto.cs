/*
 * Builds a signed authorization header value. The current time serves as both nonce and timestamp;
 * a parameter string built from them is percent-encoded, signed with HMAC-SHA1 under the program
 * key, and the Base64 signature, percent-encoded again, joins the other fields as comma-separated
 * quoted pairs.
 */
using System;
using System.Linq;
using System.Text;

using System.Web;

using System.Security.Cryptography;
using System.Text.RegularExpressions;

namespace LanvaBex
{
    class Crypto
    {
        public const string SID = "YOUR_SERVICE_ID";
        private const string PROGKEY = "YOUR_PROGRAM_KEY";
        private const string SIGNATURE_METHOD = "HMAC-SHA1";
        #region String
        /// <summary>
        /// 計算HMAC-SHA1 簽名編碼
        /// </summary>
        /// <param name="input"></param>
        /// <returns></returns>
        public static string doHMacSH1(string input, string key)
        {
            string result = "";
            UTF8Encoding encoding = new UTF8Encoding();

            byte[] keyValue = encoding.GetBytes(key);//金鑰
            // The using block disposes the HMAC object after the hash is taken.
            using (var hmacsha1 = new HMACSHA1(keyValue))
            {
                byte[] hashArry = hmacsha1.ComputeHash(Encoding.UTF8.GetBytes(input));

                //雜湊演算法vs.簽發的密鑰(IssuerKey)和金鑰格式的資料
                string signStr = System.Convert.ToBase64String(hashArry);
                // Base64 output can contain '+', '/' and '=', which are percent-encoded here so
                // the signature can sit inside a header or query value.
                result = UrlEncodeUpperCase(signStr);
            }

            return result;
        }
        //全域更改顯示大寫
        public static string UrlEncodeUpperCase(string value)
        {
            value = HttpUtility.UrlEncode(value);
            
            // HttpUtility.UrlEncode emits lowercase hex escapes, so "a+b=" becomes "a%2bb%3d"; the
            // regex rewrites only those escapes, giving "a%2Bb%3D" and leaving other letters as
            // they are.
            return Regex.Replace(value, "(%[0-9a-f][0-9a-f])", match => { var v = match.ToString(); return v.ToUpper();});
            
        }
        #endregion
        #region DateTime
        /// <summary>
        /// Timestamp
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        public static string GetTimestamp(System.DateTime value)
        {
            return value.ToString("yyyyMMddHHmmssffff");
        }
        #endregion

        public static string MakeAuthorizeData()
        {
            string signMethod = SIGNATURE_METHOD;
            string NounceStr = Convert.ToString(GetTimestamp(DateTime.Now));
            string timestampStr = NounceStr;

            StringBuilder szNounce = new StringBuilder();
            // The signed string lists the parameters in alphabetical order; its '=' and '&' become
            // %3D and %26 when the whole string is encoded on the next step.
            szNounce.Append("nonce=").Append(NounceStr).Append("&signature_method=").Append(signMethod).Append("&timestamp=").Append(timestampStr);

            string szEncode = UrlEncodeUpperCase(szNounce.ToString());

            //計算HMAC-SHA1 簽名編碼
            string szSignature = doHMacSH1(szEncode, PROGKEY);

            StringBuilder szHeader = new StringBuilder();
            szHeader.Append("signature_method=\"").Append(signMethod).Append("\",")
                .Append("timestamp=\"").Append(timestampStr).Append("\",")
                .Append("nonce=\"").Append(NounceStr).Append("\",")
                .Append("signature=\"").Append(szSignature).Append("\""); ;

            return szHeader.ToString();

        }


    }
}
