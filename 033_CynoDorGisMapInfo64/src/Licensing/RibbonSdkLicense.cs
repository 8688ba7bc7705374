/*
 * Builds and checks add-in license keys: customer id, add-in name and expiry are packed into a
 * small XML element, DES-encrypted with a fixed key and IV, and Base64-encoded.
 * GetLicense(licenseKey) reverses this through the private EncryptedCode setter, while the other
 * overload sets the fields directly so EncryptedCode can produce a key. CheckLicense then compares
 * the stored name and expiry with the caller's and throws a license exception on mismatch.
 */
using System;
using System.IO;
using System.Linq;
using System.Security.Cryptography;
using System.Text;
using System.Xml.Linq;

namespace CynoDor.Gis.MapInfo64.Licensing
{
    public class RibbonSdkLicense
    {
        #region Static methods

        private const string EncrpytionKey = "ENCRYPTION_KEY_PLACEHOLDER";
        /// <summary>
        /// Used for both writing and reading ValidTo, so ParseExact accepts only strings in this
        /// exact form.
        /// </summary>
        private const string DateFormat = "yyyyMMdd:hhmmss";

        public static RibbonSdkLicense GetLicense(string customerId, string addInName, DateTime? validTo)
        {
            return new RibbonSdkLicense(customerId, addInName, validTo);
        }

        public static RibbonSdkLicense GetLicense(string licenseKey)
        {
            return new RibbonSdkLicense(licenseKey);
        }

        #endregion

        #region Constructor

        private RibbonSdkLicense(string licenseKey)
        {
            this.EncryptedCode = licenseKey;
        }

        private RibbonSdkLicense(string customerId, string addInName, DateTime? validTo)
        {
            this.CustomerId = customerId;
            this.AddInName = addInName;
            this.ValidTo = validTo;
        }
        #endregion

        #region Public

        public string EncryptedCode
        {
            get
            {
                var xml = new XElement("License",
                    new XElement("CustomerId", this.CustomerId),
                    new XElement("AddInName", this.AddInName),
                    new XElement("ValidTo", this.ValidToString)
                ).ToString();
                return Encrypt(xml, EncrpytionKey);
            }
            private set
            {
                // A null or empty key leaves every field null. A key that fails to decrypt yields
                // an empty string, which XElement.Parse rejects with an XmlException.
                if (!string.IsNullOrEmpty(value))
                {
                    string decrypted = Decrypt(value, EncrpytionKey);

                    var xml = XElement.Parse(decrypted);
                    this.CustomerId = xml.Element("CustomerId")?.Value;
                    this.AddInName = xml.Element("AddInName")?.Value;
                    this.ValidToString = xml.Element("ValidTo")?.Value;
                }
            }
        }

        #endregion

        #region Private

        private string CustomerId { get; set; }
        private string AddInName { get; set; }
        private string ValidToString { get; set; }

        public DateTime? ValidTo
        {
            get
            {
                // An empty ValidToString, as written for a null ValidTo, reads back as no expiry.
                if (!string.IsNullOrEmpty(this.ValidToString))
                {
                    return DateTime.ParseExact(this.ValidToString, DateFormat, null);
                }
                return null;
            }
            set
            {
                this.ValidToString = (value != null) ? value.Value.ToString(DateFormat) : string.Empty;
            }
        }

        public void CheckLicense(string addInName)
        {
            // Names are compared case-insensitively through ToLower, so a key issued for MyAddIn
            // matches myaddin.
            if (this.AddInName.ToLower() != addInName.ToLower())
            {
                throw new LicenseInvalidException();
            }
            // With no ValidTo, the remaining days count as int.MaxValue, so the license never
            // expires. Otherwise the difference to today's midnight is taken, and TimeSpan.Days
            // truncates toward zero. A ValidTo twelve hours before midnight gives 0 and passes,
            // while one a full day before gives -1 and throws.
            if ((ValidTo.HasValue?(ValidTo.Value - DateTime.Now.Date).Days:int.MaxValue) < 0)
            {
                throw new LicenseExpiredException();
            }

        }
        #endregion

        #region Helper

        public static string Encrypt(string stringToEncrypt, string encryptionKey)
        {
            // Decrypt uses the same IV bytes, and both must match for a key to round-trip.
            byte[] initVectorBytes = { 10, 20, 30, 40, 50, 60, 70, 80 };

            try
            {
                // Keys of more than three characters go through Substring(0, 8). Shorter ones are
                // padded with spaces to eight characters, which UTF-8 turns into the 8 bytes DES
                // needs when each is ASCII.
                encryptionKey = encryptionKey.Length > 3 ? encryptionKey.Substring(0, 8) : encryptionKey.PadRight(8);

                byte[] encryptionKeyBytes = Encoding.UTF8.GetBytes(encryptionKey);

                DESCryptoServiceProvider desProvider = new DESCryptoServiceProvider();

                byte[] plainTextBytes = Encoding.UTF8.GetBytes(stringToEncrypt);

                MemoryStream memoryStream = new MemoryStream();
                CryptoStream cryptoStream = new CryptoStream(memoryStream, desProvider.CreateEncryptor(encryptionKeyBytes, initVectorBytes), CryptoStreamMode.Write);
                cryptoStream.Write(plainTextBytes, 0, plainTextBytes.Length);
                // FlushFinalBlock writes the padded last block; without it, ToArray would miss the
                // tail of the cipher text.
                cryptoStream.FlushFinalBlock();

                byte[] cipherTextBytes = memoryStream.ToArray();

                return Convert.ToBase64String(cipherTextBytes);
            }
            catch (Exception)
            {
                // Any failure returns an empty string instead of throwing, so callers get an empty
                // key.
                return String.Empty;
            }

        }

        /// <summary>  
        /// Decrypt the given string using DES.  The string to be decrypted must have been encrypted with  
        /// the algorithm, using the same key and initialization vector. 
        /// </summary>  
        /// <param name="stringToDecrypt">The BASE64 encoded string of cipher text.</param>  
        /// <returns>The unencrypted string.</returns>  
        public static string Decrypt(string stringToDecrypt, string encryptionKey)
        {
            if (string.IsNullOrEmpty(stringToDecrypt))
            {
                return string.Empty;
            }

            byte[] initVectorBytes = { 10, 20, 30, 40, 50, 60, 70, 80 };

            try
            {
                encryptionKey = encryptionKey.Length > 3 ? encryptionKey.Substring(0, 8) : encryptionKey.PadRight(8);

                byte[] encryptionKeyBytes = Encoding.UTF8.GetBytes(encryptionKey);

                DESCryptoServiceProvider desProvider = new DESCryptoServiceProvider();

                // Invalid Base64 throws FormatException here, which the catch below turns into an
                // empty result.
                byte[] stringToDecryptBytes = Convert.FromBase64String(stringToDecrypt);

                MemoryStream memoryStream = new MemoryStream();
                CryptoStream cryptoStream = new CryptoStream(memoryStream, desProvider.CreateDecryptor(encryptionKeyBytes, initVectorBytes), CryptoStreamMode.Write);
                cryptoStream.Write(stringToDecryptBytes, 0, stringToDecryptBytes.Length);
                cryptoStream.FlushFinalBlock();

                byte[] plainTextBytes = memoryStream.ToArray();

                return Encoding.UTF8.GetString(plainTextBytes);
            }
            catch (Exception)
            {
                return String.Empty;
            }
        }

        #endregion
    }
}
