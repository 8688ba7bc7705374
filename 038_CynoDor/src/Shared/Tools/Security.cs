/*
 * Encrypts and decrypts strings with DES using an eight-character key and a fixed IV, passing the
 * ciphertext around as Base64. It also produces uppercase hex MD5 digests. The Dbms pair uses the
 * class constant as the key. Encrypt and Decrypt only invert each other under the same key, and
 * both return an empty string instead of throwing on failure.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace CynoDor.Shared.Tools
{
    public class Security
    {
        /// <summary>
        /// Both Dbms methods share this key. Changing it means values stored earlier no longer
        /// decrypt to their original text.
        /// </summary>
        private const string DbmsPwdKey = "DBMS_KEY_PLACEHOLDER";

        /// <summary>
        /// Entschlüsselt ein Kennwort, das in der MPC_Settings-Tabelle für DBMS gespeichert ist
        /// </summary>
        public static string DecryptDbms(string stringToDecrypt)
        {
            return Decrypt(stringToDecrypt, DbmsPwdKey);
        }


        /// <summary>
        /// Entschlüsselt ein Kennwort, das in der MPC_Settings-Tabelle für DBMS gespeichert ist
        /// </summary>
        public static string Decrypt(string stringToDecrypt, string encryptionKey)
        {
            if (string.IsNullOrEmpty(stringToDecrypt))
            {
                return string.Empty;
            }
            var IV = new byte[] { 10, 20, 30, 40, 50, 60, 70, 80 };
            try
            {
                // Exakt 8 Zeichen
                encryptionKey = encryptionKey.Length <= 8 ? encryptionKey.PadRight(8) : encryptionKey.Substring(0, 8);
                // A key "abc" becomes "abc" plus five spaces, and a longer key keeps its first
                // eight characters. These give the 8 bytes DES needs only when all are ASCII;
                // otherwise creating the decryptor throws and the method returns empty.
                var key = Encoding.UTF8.GetBytes(encryptionKey);
                var des = new DESCryptoServiceProvider();
                var buffer = Convert.FromBase64String(stringToDecrypt);
                var ms = new MemoryStream();
                // In write mode the ciphertext goes in and the plaintext collects in ms.
                // FlushFinalBlock handles the last block and strips padding before ToArray.
                // Invalid Base64, a wrong key or bad padding throw and yield an empty string.
                var cs = new CryptoStream(ms, des.CreateDecryptor(key, IV), CryptoStreamMode.Write);
                cs.Write(buffer, 0, buffer.Length);
                cs.FlushFinalBlock();
                Encoding encoding = Encoding.UTF8;
                return encoding.GetString(ms.ToArray());
            }
            catch (Exception)
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Verschlüsselt ein Kennwort für Verwendung in DBMS
        /// </summary>
        public static string EncryptDbms(string stringToEncrypt)
        {
            return Encrypt(stringToEncrypt, DbmsPwdKey);
        }


        /// <summary>
        /// Verschlüsselt ein Kennwort für Verwendung in DBMS
        /// </summary>
        public static string Encrypt(string stringToEncrypt, string encryptionKey)
        {
            var IV = new byte[] { 10, 20, 30, 40, 50, 60, 70, 80 };
            try
            {
                // This uses the same key normalization as Decrypt, so both methods derive
                // identical key bytes.
                encryptionKey = encryptionKey.Length <= 8 ? encryptionKey.PadRight(8) : encryptionKey.Substring(0, 8);
                var key = Encoding.UTF8.GetBytes(encryptionKey);
                var des = new DESCryptoServiceProvider();
                var buffer = Encoding.UTF8.GetBytes(stringToEncrypt);
                var ms = new MemoryStream();
                var cs = new CryptoStream(ms, des.CreateEncryptor(key, IV), CryptoStreamMode.Write);
                cs.Write(buffer, 0, buffer.Length);
                cs.FlushFinalBlock();
                // Padding rounds the output up to whole 8-byte blocks: 5 input bytes give 8 bytes,
                // which become 12 Base64 characters. A null input throws in GetBytes and returns
                // empty.
                return Convert.ToBase64String(ms.ToArray());
            }
            catch (Exception)
            {
                return string.Empty;
            }
        }


        /// <summary>
        /// Erstellt einen MD5-Hash
        /// </summary>
        public static string Md5StringHash(string strString)
        {
            var md5Service = new MD5CryptoServiceProvider();
            var sb = "";

            var arr8Bytes = Encoding.UTF8.GetBytes(strString);
            var arr16Bytes = md5Service.ComputeHash(arr8Bytes);

            // Each of the 16 digest bytes becomes two hex digits, so byte 10 gives "A" and then
            // "0A", for 32 characters in total. A null input throws, since nothing here catches
            // it.
            for (var i = 0; i <= arr16Bytes.Length - 1; i++)
            {
                var s = arr16Bytes[i].ToString("X");
                if (s.Length == 1)
                {
                    s = "0" + s;
                }
                sb = sb + s;
            }

            return sb;
        }
    }
}
