/*
 * Turns strings into Base64 DES ciphertext and back, and hashes strings with MD5 into uppercase
 * hex. Both cipher directions cut or pad the key to eight characters and use the same IV bytes, so
 * only text produced by Encrypt with the same key decrypts. EncryptDbms and DecryptDbms supply the
 * class's built-in key. The cipher methods catch every exception inside their work and return an
 * empty string instead.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace CynoDor.Shared.Tools
{
    public class Security
    {
        #region DBMS Unified
        /// <summary>
        /// Shared by EncryptDbms and DecryptDbms; as with any key passed here, only its first eight
        /// characters are used.
        /// </summary>
        private const string DbmsPwdKey = "CHANGEME";

        public static string DecryptDbms(string stringToDecrypt)
        {
            return Decrypt(stringToDecrypt, DbmsPwdKey);
        }

        public static string Decrypt(string stringToDecrypt, string encryptionKey) 
        {
            // Null or empty input gives an empty string, the same value a failed decryption
            // returns, so callers cannot tell the two apart.
            if (string.IsNullOrEmpty(stringToDecrypt))
                return string.Empty;

            // These bytes must equal the IV in Encrypt; with different bytes the first decrypted
            // block would not match the original text.
            var Iv = new byte[] { 0xA, 0x14, 0x1E, 0x28, 0x32, 0x3C, 0x46, 0x50 };
            byte[] buffer3;
            DESCryptoServiceProvider provider;
            byte[] buffer2;
            MemoryStream stream;
            string str2;
            try
            {
                string str;
                // DES needs an 8-byte key: "abc" becomes "abc" plus five spaces, and "abcdefghij"
                // becomes "abcdefgh". A character outside ASCII takes more than one UTF-8 byte, so
                // the key exceeds eight bytes, key setup throws and the result is empty.
                if (encryptionKey.Length <= 7)
                    str = encryptionKey.PadRight(8);
                else
                    str = encryptionKey.Substring(0, 8);
                encryptionKey = str;
                buffer3 = Encoding.UTF8.GetBytes(encryptionKey);
                provider = new DESCryptoServiceProvider();
                // Malformed Base64 throws here and is caught, so the method returns an empty
                // string.
                buffer2 = Convert.FromBase64String(stringToDecrypt);
                stream = new MemoryStream();
                CryptoStream stream2 = new CryptoStream(stream, provider.CreateDecryptor(buffer3, Iv), CryptoStreamMode.Write);
                stream2.Write(buffer2, 0, buffer2.Length);
                // FlushFinalBlock decrypts the last block and strips the padding; without it the
                // end of the plaintext would be missing from the stream.
                stream2.FlushFinalBlock();
                str2 = Encoding.UTF8.GetString(stream.ToArray());
            }
            catch (Exception)
            {
                str2 = string.Empty;
            }
            return str2;
        }

        public static string EncryptDbms(string stringToEncrypt)
        {
            return Encrypt(stringToEncrypt, DbmsPwdKey);
        }

        public static string Encrypt(string stringToEncrypt, string encryptionKey)
        {
            var Iv = new byte[] { 0xA, 0x14, 0x1E, 0x28, 0x32, 0x3C, 0x46, 0x50 };
            byte[] buffer3;
            DESCryptoServiceProvider provider;
            byte[] buffer2;
            string str2;
            try
            {
                string str;
                // This must match the key handling in Decrypt, or the text cannot be decrypted
                // again.
                if (encryptionKey.Length <= 7)
                    str = encryptionKey.PadRight(8);
                else
                    str = encryptionKey.Substring(0, 8);
                encryptionKey = str;
                buffer3 = Encoding.UTF8.GetBytes(encryptionKey);
                provider = new DESCryptoServiceProvider();
                // A null input throws here and is caught, so Encrypt returns an empty string
                // instead of failing.
                buffer2 = Encoding.UTF8.GetBytes(stringToEncrypt);
                MemoryStream stream = new MemoryStream();
                CryptoStream stream2 = new CryptoStream(stream, provider.CreateEncryptor(buffer3, Iv), CryptoStreamMode.Write);
                stream2.Write(buffer2, 0, buffer2.Length);
                stream2.FlushFinalBlock();
                // Padding always adds at least one byte, so 5 plaintext bytes become 8 cipher
                // bytes (12 Base64 characters), and 8 bytes become 16 (24 characters).
                str2 = Convert.ToBase64String(stream.ToArray());
            }
            catch (Exception)
            {
                str2 = string.Empty;
            }
            return str2;
        }
        #endregion
        
        /// <summary>MD5加密</summary>  
        /// <param name="strString">待加密的字符串</param>  
        public static string Md5StringHash(string strString)
        {
            var md5 = new MD5CryptoServiceProvider();
            string md5Out = "";

            var encodedBytes = Encoding.UTF8.GetBytes(strString);
            var hashedDataBytes = md5.ComputeHash(encodedBytes);

            // Each of the 16 digest bytes becomes two uppercase hex digits: 0x0A formats as "A"
            // and is padded to "0A", giving 32 characters. Null input is not caught and throws.
            for (int i = 0; i <= hashedDataBytes.Length - 1; i++)
            {
                string hashByte = hashedDataBytes[i].ToString("X");
                if (hashByte.Length == 1) hashByte = "0" + hashByte;
                md5Out = md5Out + hashByte;
            }

            return md5Out;
        }
    }
}
