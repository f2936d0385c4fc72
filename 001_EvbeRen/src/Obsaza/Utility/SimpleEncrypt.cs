/*
 * Turns strings and byte arrays into Base64 text with the AES class's EncryptData, and back again
 * with DecryptData, passing the B128 block and K128 key settings on every call. The one-argument
 * string methods forward to the two-argument overloads with ECKey. The binary methods choose ECKey
 * or ECKUey from a flag. Each method converts its key to UTF-8 bytes and runs Array.Clear over its
 * working buffers after use. Failures are reported by returning an empty string or an empty array
 * rather than by throwing.
 */
using System;
using System.Text;
using System.Security.Cryptography;

namespace Obsaza.Utility
{
    /// <summary>
    /// Has no instance state: only constant key strings and static methods, so calls share nothing
    /// but the constants.
    /// </summary>
    public class SimpleEncrypt
    {
        /// <summary>
        /// Default key for the string overloads, and the key the binary methods use when
        /// UseSystemKey is true; it reaches EncryptData as its UTF-8 bytes, so its byte length
        /// matters, not its character count.
        /// </summary>
        private const string ECKey = "PLACEHOLDER_KEY1";
        private const AES.nBlock EnB = AES.nBlock.B128;
        /// <summary>
        /// Key the binary methods use when UseSystemKey is false; BinaryDecrypt gets the same key
        /// bytes only if it is given the same flag value that BinaryEncrypt was given.
        /// </summary>
        private const string ECKUey = "PLACEHOLDER_KEY2";
        private const AES.nKey EnK = AES.nKey.K128;


        /// <summary>
        /// Uses ECKey, so its output pairs with the one-argument StringDecrypt.
        /// </summary>
        public static string StringEncrypt(string WEStr)
        {
            return StringEncrypt(WEStr, ECKey);
        }
        /// <summary>
        /// Encodes WEStr as UTF-8, encrypts it with the UTF-8 bytes of key and returns the cipher
        /// bytes as Base64; for example, a 16-byte cipher result becomes a 24-character string.
        /// </summary>
        public static string StringEncrypt(string WEStr, string key)
        {
            
            string SERetStr;
            // These sizing calls run before the try, so a null WEStr or key throws to the caller
            // here instead of producing the empty-string result of the catch.
            byte[] bytetmp = new byte[System.Text.Encoding.UTF8.GetBytes(WEStr).Length];
            byte[] bytesecretT = new byte[System.Text.Encoding.UTF8.GetBytes(WEStr).Length];
            byte[] bytekey = new byte[System.Text.Encoding.UTF8.GetBytes(key).Length];
            try
            {
                AES encAES = new AES();

                bytetmp = System.Text.Encoding.UTF8.GetBytes(WEStr);
                bytekey =  System.Text.Encoding.UTF8.GetBytes(key);
                // The plaintext and key arrays go in by ref, and the cipher bytes come from the
                // return value, replacing the pre-sized array.
                bytesecretT = encAES.EncryptData(ref bytetmp, ref bytekey, AES.nBlock.B128, AES.nKey.K128);             
                SERetStr = Convert.ToBase64String(bytesecretT, 0, bytesecretT.Length);
               
 
                encAES = null;

                // The Base64 result already exists as a string at this point, so wiping the
                // plaintext, cipher and key buffers cannot change what is returned.
                if (!(bytetmp == null) & bytetmp.Length > 0) { Array.Clear(bytetmp, 0, bytetmp.Length - 1); }
                bytetmp = null;
                if (!(bytesecretT == null) & bytesecretT.Length > 0) { Array.Clear(bytesecretT, 0, bytesecretT.Length - 1); }
                bytesecretT = null;
                if (!(bytekey == null) & bytekey.Length > 0) { Array.Clear(bytekey, 0, bytekey.Length - 1); }
                bytekey = null;

                return SERetStr;


            }
            catch
            {
                if (!(bytetmp == null) & bytetmp.Length > 0) { Array.Clear(bytetmp, 0, bytetmp.Length - 1); }
                bytetmp = null;
                if (!(bytesecretT == null) & bytesecretT.Length > 0) { Array.Clear(bytesecretT, 0, bytesecretT.Length - 1); }
                bytesecretT = null;
                if (!(bytekey == null) & bytekey.Length > 0) { Array.Clear(bytekey, 0, bytekey.Length - 1); }
                bytekey = null;

                // Any exception inside the try is swallowed, and the caller sees only the empty
                // result.
                SERetStr = "";
                return "";
            }

        }

        /// <summary>
        /// Uses ECKey, the same default as the one-argument StringEncrypt.
        /// </summary>
        public static string StringDecrypt(string WEStr)
        {
            return StringDecrypt(WEStr, ECKey);
        }

        /// <summary>
        /// Base64-decodes WEStr, decrypts it with the UTF-8 bytes of key and reads the result as
        /// UTF-8 text; each stage has its own try, logs the exception message to the console and
        /// returns an empty string on failure.
        /// </summary>
        public static string StringDecrypt(string WEStr, string key)
        {
            string STRetStr;
            AES decAES;
            // The buffers start as empty arrays rather than null, because the cleanup at the end
            // reads their Length.
            byte[] ETbytetmp = new byte[0];
            byte[] ETbytesecret = new byte[0];
            byte[] ETbytekey = new byte[0];

            try
            {
                STRetStr = "";
                // Empty input returns at once, before any AES instance is made; a null WEStr
                // passes this check and is then rejected by Base64 decoding, which also returns an
                // empty string.
                if (WEStr == "") { return "";}
                decAES = new AES();    
            }
            catch (Exception e)
            {
                Console.WriteLine("StringDecrypt error :" + e.Message);
                STRetStr = "";
                return "";
            }             
           
            try
            {
                ETbytekey = System.Text.Encoding.UTF8.GetBytes(key);
            }
            catch (Exception e)
            {
                Console.WriteLine("StringDecrypt error :" + e.Message);
                return "";
            }

            try
            {
                // Text that is not valid Base64 throws FormatException here and ends in the empty
                // result.
                ETbytetmp = Convert.FromBase64String(WEStr);        
            }
            catch (Exception e)
            {
                Console.WriteLine("StringDecrypt error :" + e.Message);
                return "";
            }
               
            try
            {                  
                // Argument order matches EncryptData: cipher bytes first, then key bytes, both by
                // ref.
                ETbytesecret = decAES.DecryptData(ref ETbytetmp, ref ETbytekey, AES.nBlock.B128, AES.nKey.K128);                    
            }
            catch (Exception e)
            {
                Console.WriteLine("StringDecrypt error :" + e.Message);
                return "";
            }           
            
            try
            {
                // Read as UTF-8 because StringEncrypt encoded the plaintext that way; with the
                // default UTF8 encoding, invalid byte sequences become replacement characters
                // rather than an exception.
                STRetStr = System.Text.Encoding.UTF8.GetString(ETbytesecret, 0, ETbytesecret.Length);
            }
            catch (Exception e)
            {
                Console.WriteLine("StringDecrypt error :" + e.Message);
                STRetStr = "";
                return "";
            }  
            
            try
            {
                // This cleanup runs only on the success path; the earlier returns leave the
                // buffers untouched.
                decAES = null;
                if (!(ETbytetmp == null) & ETbytetmp.Length > 0) { Array.Clear(ETbytetmp, 0, ETbytetmp.Length - 1); }
                ETbytetmp = null;
                if (!(ETbytesecret == null) & ETbytesecret.Length > 0) { Array.Clear(ETbytesecret, 0, ETbytesecret.Length - 1); }
                ETbytesecret = null;
                if (!(ETbytekey == null) & ETbytekey.Length > 0) { Array.Clear(ETbytekey, 0, ETbytekey.Length - 1); }
                ETbytekey = null;

                return STRetStr;
            }
            catch (Exception e)
            {
                Console.WriteLine("StringDecrypt error :" + e.Message);
                return "";
            }            
        }

        //BinaryEncrypt 自行加密方式
        public static string BinaryEncrypt(byte[] bytIn, bool UseSystemKey)
        {
            string SERetStr;
            // bytIn.Length is read before the try, so a null bytIn throws to the caller instead of
            // returning an empty string.
            byte[] ETbytetmp = new byte[bytIn.Length];
            byte[] ETbytesecret = new byte[System.Text.Encoding.UTF8.GetBytes(ECKey).Length];
            
            try
            {
                AES encAES = new AES();
                                
                // The flag picks the key bytes; BinaryDecrypt must be given the same value to get
                // the same key.
                if (UseSystemKey) { ETbytesecret = System.Text.Encoding.UTF8.GetBytes(ECKey); }
                else { ETbytesecret = System.Text.Encoding.UTF8.GetBytes(ECKUey); }
                ETbytetmp = encAES.EncryptData(ref bytIn, ref ETbytesecret, AES.nBlock.B128, AES.nKey.K128);               
                SERetStr = Convert.ToBase64String(ETbytetmp, 0, ETbytetmp.Length);
                encAES = null;

                // bytIn still refers to the caller's array unless EncryptData replaced it through
                // ref, so this clear also overwrites the data the caller passed in.
                if (!(bytIn == null) & bytIn.Length > 0) { Array.Clear(bytIn, 0, bytIn.Length - 1); }
                bytIn = null;
                if (!(ETbytetmp == null) & ETbytetmp.Length > 0) { Array.Clear(ETbytetmp, 0, ETbytetmp.Length - 1); }
                ETbytetmp = null;
                if (!(ETbytesecret == null) & ETbytesecret.Length > 0) { Array.Clear(ETbytesecret, 0, ETbytesecret.Length - 1); }
                ETbytesecret = null;

                return SERetStr;
                
            }
            catch (Exception e)
            {
                Console.WriteLine("StringEncrypt error :" + e.Message);
                if (!(bytIn == null) & bytIn.Length > 0) { Array.Clear(bytIn, 0, bytIn.Length - 1); }
                bytIn = null;
                if (!(ETbytetmp == null) & ETbytetmp.Length > 0) { Array.Clear(ETbytetmp, 0, ETbytetmp.Length - 1); }
                ETbytetmp = null;
                if (!(ETbytesecret == null) & ETbytesecret.Length > 0) { Array.Clear(ETbytesecret, 0, ETbytesecret.Length - 1); }
                ETbytesecret = null;

                // Failure is signalled only by the empty string, as in StringEncrypt.
                SERetStr = "";
                return "";
            }

        }

        //BinaryDecrypt 自行解密版
        public static byte[] BinaryDecrypt(string WEStr, bool UseSystemKey)
        {
            AES decAES;
            // ETbytesecret starts as a zero-length array and is returned on every failure path, so
            // callers get an empty array, not null.
            byte[] ETbytetmp = new byte[0];
            byte[] ETbytesecret = new byte[0];
            byte[] ETbytekey = new byte[0];
            try
            {
                // A null WEStr passes this check and fails later at Base64 decoding, which also
                // returns the empty array.
                if (WEStr == "") {return ETbytesecret;}
                decAES = new AES();
            }
            catch (Exception e)
            {
                Console.WriteLine("StringDecrypt error :" + e.Message);
                return ETbytesecret;
            }

            try
            {              
                if (UseSystemKey) { ETbytekey = System.Text.Encoding.UTF8.GetBytes(ECKey); }
                else { ETbytekey = System.Text.Encoding.UTF8.GetBytes(ECKUey); }                
            }
            catch (Exception e)
            {
                Console.WriteLine("StringDecrypt error :" + e.Message);
                return ETbytesecret;
            }

            try
            {                
                ETbytetmp = Convert.FromBase64String(WEStr);               
            }
            catch (Exception e)
            {
                Console.WriteLine("StringDecrypt error :" + e.Message);
                return ETbytesecret;
            }

            try
            {
                ETbytesecret = decAES.DecryptData(ref ETbytetmp, ref ETbytekey, AES.nBlock.B128, AES.nKey.K128);               
            }
            catch (Exception e)
            {
                Console.WriteLine("StringDecrypt error :" + e.Message);
                return ETbytesecret;
            }

            try
            {                
                // The decrypted array is the return value, so only the cipher and key buffers are
                // cleared here.
                decAES = null;
                if (!(ETbytetmp == null) & ETbytetmp.Length > 0) { Array.Clear(ETbytetmp, 0, ETbytetmp.Length - 1); }
                ETbytetmp = null;
                if (!(ETbytekey == null) & ETbytekey.Length > 0) { Array.Clear(ETbytekey, 0, ETbytekey.Length - 1); }
                ETbytekey = null;

                return ETbytesecret;
            }
            catch (Exception e)
            {
                Console.WriteLine("StringDecrypt error :" + e.Message);
                return ETbytesecret;
            }
            
        }
    }
}
