using System;
using System.IO;
using System.Security.Cryptography;

namespace Obsaza.Utility
{
    /// <summary>
    /// Rijndael over System.Security.Cryptography. Block and key sizes are counted in 32-bit words.
    /// The key bytes are cut or padded with zeros to the key size. The output is a random IV
    /// followed by the CBC cipher text with PKCS7 padding.
    /// </summary>
    public class AES
    {
        public enum nKey
        {
            K128 = 4,
            K192 = 6,
            K256 = 8
        }

        public enum nBlock
        {
            B128 = 4,
            B192 = 6,
            B256 = 8
        }

        private static RijndaelManaged Create(byte[] key, nBlock block, nKey keySize)
        {
            RijndaelManaged r = new RijndaelManaged();
            r.Mode = CipherMode.CBC;
            r.Padding = PaddingMode.PKCS7;
            r.BlockSize = (int)block * 32;
            r.KeySize = (int)keySize * 32;
            byte[] k = new byte[(int)keySize * 4];
            Array.Copy(key, k, Math.Min(key.Length, k.Length));
            r.Key = k;
            return r;
        }

        public byte[] EncryptData(ref byte[] data, ref byte[] key, nBlock block, nKey keySize)
        {
            using (RijndaelManaged r = Create(key, block, keySize))
            {
                r.GenerateIV();
                byte[] body = r.CreateEncryptor().TransformFinalBlock(data, 0, data.Length);
                byte[] ret = new byte[r.IV.Length + body.Length];
                Buffer.BlockCopy(r.IV, 0, ret, 0, r.IV.Length);
                Buffer.BlockCopy(body, 0, ret, r.IV.Length, body.Length);
                return ret;
            }
        }

        public byte[] DecryptData(ref byte[] data, ref byte[] key, nBlock block, nKey keySize)
        {
            using (RijndaelManaged r = Create(key, block, keySize))
            {
                int ivLength = (int)block * 4;
                byte[] iv = new byte[ivLength];
                Buffer.BlockCopy(data, 0, iv, 0, ivLength);
                r.IV = iv;
                return r.CreateDecryptor().TransformFinalBlock(data, ivLength, data.Length - ivLength);
            }
        }
    }
}
