using System.Security.Cryptography;

namespace Obsaza.Utility
{
    /// <summary>
    /// Triple DES in ECB mode with PKCS7 padding. ECB takes no IV, so the iv argument is not used.
    /// </summary>
    public static class Des3
    {
        private static byte[] Run(byte[] key, byte[] data, bool encrypt)
        {
            using (TripleDESCryptoServiceProvider des = new TripleDESCryptoServiceProvider())
            {
                des.Key = key;
                des.Mode = CipherMode.ECB;
                des.Padding = PaddingMode.PKCS7;
                ICryptoTransform t = encrypt ? des.CreateEncryptor() : des.CreateDecryptor();
                return t.TransformFinalBlock(data, 0, data.Length);
            }
        }

        public static byte[] Des3EncodeECB(byte[] key, byte[] iv, byte[] data)
        {
            return Run(key, data, true);
        }

        public static byte[] Des3DecodeECB(byte[] key, byte[] iv, byte[] data)
        {
            return Run(key, data, false);
        }
    }
}
