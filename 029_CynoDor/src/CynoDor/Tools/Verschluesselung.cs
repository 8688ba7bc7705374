/*
 * Encrypts and decrypts strings with DES in the provider's default mode and padding. Text goes in
 * as UTF-8 and comes out as Base64, using an 8-character key and a fixed IV shared by both
 * directions. The DBMS pair wraps the general methods with the class key constant, and
 * MD5StringHash produces a hex digest.
 */
using System;

using System.Linq;
using System.Text;

namespace CynoDor.Tools
{
    public class Verschluesselung
    {
        /// <summary>
        /// Shared by VerschluesselDBMS and EntschluesselDBMS, so values stored with one decrypt
        /// with the other only while this constant stays the same.
        /// </summary>
        private const string DBMS_PWD_KEY = "YOUR_KEY";

        public Verschluesselung()
        {
        }


        public static string EntschluesselDBMS(string stringToDecrypt)
        {
            return Entschluessel(stringToDecrypt, DBMS_PWD_KEY);
        }


        /// <summary>
        /// Returns string.Empty for null or empty input and for every failure caught below, such as
        /// bad Base64, a wrong key or a null key. Callers therefore cannot tell a failure from an
        /// empty plaintext.
        /// </summary>
        public static string Entschluessel(string stringToDecrypt, string sEncryptionKey)
        {
            if (string.IsNullOrEmpty(stringToDecrypt))
                return string.Empty;

            byte[] key = { };
            byte[] IV = { 10, 20, 30, 40, 50, 60, 70, 80 };
            byte[] inputByteArray = new byte[stringToDecrypt.Length + 1];
            try
            {
                // DES needs an 8-byte key: longer keys keep their first 8 characters, and shorter
                // ones are padded with spaces, e.g. "abc" gets five trailing spaces. A non-ASCII
                // character encodes to several UTF-8 bytes, which makes the key too long and ends
                // in the catch.
                if (sEncryptionKey.Length > 8)
                    sEncryptionKey = sEncryptionKey.Substring(0, 8);
                else
                    sEncryptionKey = sEncryptionKey.PadRight(8);

                key = System.Text.Encoding.UTF8.GetBytes(sEncryptionKey);
                System.Security.Cryptography.DESCryptoServiceProvider des = new System.Security.Cryptography.DESCryptoServiceProvider();
                inputByteArray = Convert.FromBase64String(stringToDecrypt);
                System.IO.MemoryStream ms = new System.IO.MemoryStream();
                System.Security.Cryptography.CryptoStream cs = new System.Security.Cryptography.CryptoStream(ms, des.CreateDecryptor(key, IV), System.Security.Cryptography.CryptoStreamMode.Write);
                cs.Write(inputByteArray, 0, inputByteArray.Length);
                // Processes the last block and removes the padding; a wrong key usually fails
                // here.
                cs.FlushFinalBlock();

                string dString = System.Text.Encoding.UTF8.GetString(ms.ToArray());

                return dString;
            }
            catch (Exception)
            {
                //Falls es nicht funktioniert wird ein leerer String zurückgegeben
                return string.Empty;
            }
        }


        public static string VerschluesselDBMS(string stringToEncrypt)
        {
            return Verschluessel(stringToEncrypt, DBMS_PWD_KEY);
        }


        /// <summary>
        /// Unlike Entschluessel, a null stringToEncrypt throws before the try block, while other
        /// failures return string.Empty. Padding rounds the ciphertext up to a multiple of 8 bytes,
        /// so 5 UTF-8 bytes give 8 bytes and 12 Base64 characters.
        /// </summary>
        public static string Verschluessel(string stringToEncrypt, string sEncryptionKey)
        {
            byte[] key = { };
            byte[] IV = { 10, 20, 30, 40, 50, 60, 70, 80 };
            byte[] inputByteArray = new byte[stringToEncrypt.Length + 1];
            try
            {
                if (sEncryptionKey.Length > 8)
                    sEncryptionKey = sEncryptionKey.Substring(0, 8);
                else
                    sEncryptionKey = sEncryptionKey.PadRight(8);

                key = System.Text.Encoding.UTF8.GetBytes(sEncryptionKey);
                System.Security.Cryptography.DESCryptoServiceProvider des = new System.Security.Cryptography.DESCryptoServiceProvider();
                inputByteArray = Encoding.UTF8.GetBytes(stringToEncrypt);
                System.IO.MemoryStream ms = new System.IO.MemoryStream();
                System.Security.Cryptography.CryptoStream cs = new System.Security.Cryptography.CryptoStream(ms, des.CreateEncryptor(key, IV), System.Security.Cryptography.CryptoStreamMode.Write);
                cs.Write(inputByteArray, 0, inputByteArray.Length);
                cs.FlushFinalBlock();
                return Convert.ToBase64String(ms.ToArray());
            }
            catch (Exception)
            {
                return string.Empty;
            }
        }


        public static string MD5StringHash(string strString)
        {
            System.Security.Cryptography.MD5CryptoServiceProvider MD5 = new System.Security.Cryptography.MD5CryptoServiceProvider();

            string Ergebnis = "";
            string strCharac = "";
            byte[] ToHash = System.Text.Encoding.UTF8.GetBytes(strString);
            byte[] Hashed = MD5.ComputeHash(ToHash);

            for (int i = 0; i <= Hashed.Length - 1; i++)
            {
                // Hex drops leading zeros, so 0x0A gives "A", which is padded to "0A". The 16 hash
                // bytes therefore always give 32 uppercase characters.
                strCharac = Microsoft.VisualBasic.Conversion.Hex(Hashed[i]);
                if (Microsoft.VisualBasic.Strings.Len(strCharac) == 1)
                {
                    strCharac = "0" + strCharac;
                }
                Ergebnis = Ergebnis + strCharac;
            }
            return Ergebnis;
        }
    }
}
