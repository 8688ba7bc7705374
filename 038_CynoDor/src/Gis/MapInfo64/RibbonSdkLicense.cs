/*
 * Holds an add-in licence carried as an encrypted XML string with customer id, add-in name and
 * expiry. Instances come only from the two GetLicense factories. One sets the fields directly; the
 * other passes a key to the private EncryptedCode setter, which decrypts and parses it. The
 * EncryptedCode getter rebuilds and encrypts the XML on every read, and CheckLicense compares the
 * stored add-in name and expiry against the caller's name and today's date.
 */
using System;
using System.Xml.Linq;
using CynoDor.Shared.Tools;

namespace CynoDor.Gis.MapInfo64
{
    public class RibbonSdkLicense
    {
        public string EncryptedCode
        {
            // Writes the elements in the order CustomerId, AddInName, ValidTo. The setter reads
            // them by element name, so their order does not matter when parsing, and a missing
            // element leaves its field null.
            get { return Security.Encrypt(new XElement("License", new XElement("CustomerId", CustomerId), new XElement("AddInName", AddInName), new XElement("ValidTo", ValidToString)).ToString(), EncrpytionKey); }
            private set
            {
                // A null or empty key skips decryption and leaves all three fields null, so
                // ValidTo is also null.
                if (!string.IsNullOrEmpty(value))
                {
                    var x = XElement.Parse(Security.Decrypt((value), EncrpytionKey));
                    CustomerId = x.Element("CustomerId")?.Value;
                    AddInName = x.Element("AddInName")?.Value;
                    ValidToString = x.Element("ValidTo")?.Value;
                }
            }
        }

        private string CustomerId { get; set; }

        private string AddInName { get; set; }

        private string ValidToString { get; set; }

        /// <summary>
        /// Null when no expiry is stored. Setting null stores an empty string, which reads back as
        /// null.
        /// </summary>
        public DateTime? ValidTo
        {
            get
            {
                return string.IsNullOrEmpty(ValidToString) 
                    ? (DateTime?)null
                    : DateTime.ParseExact(ValidToString, DateFormat, null);
            }
            set { ValidToString = value == null ? string.Empty : value.Value.ToString(DateFormat); }
        }

        const string EncrpytionKey = "<ENCRYPTION_KEY>";

        const string DateFormat = "yyyyMMdd:hhmmss";

        public static RibbonSdkLicense GetLicense(string customerId, string addInName, DateTime? validTo)
        {
            return new RibbonSdkLicense(customerId, addInName, validTo);
        }

        public static RibbonSdkLicense GetLicense(string licenseKey)
        {
            return new RibbonSdkLicense(licenseKey);
        }

        private RibbonSdkLicense(string licenseKey)
        {
            EncryptedCode = licenseKey;
        }

        private RibbonSdkLicense(string customerId, string addInName, DateTime? validTo)
        {
            CustomerId = customerId;
            AddInName = addInName;
            ValidTo = validTo;
        }

        public void CheckLicense(string addInName)
        {
            // Compares names without regard to letter case by lower-casing both sides.
            if (AddInName.ToLower() != addInName.ToLower())
            {
                throw new LicenseInvalidException();
            }

            // A null ValidTo maps to TimeSpan.MaxValue, so a licence with no expiry is never
            // treated as expired. Days truncates toward zero: a ValidTo of today's midnight gives
            // 0 and passes, while one two days earlier gives -2 and throws.
            var days = ((ValidTo - DateTime.Now.Date) ?? TimeSpan.MaxValue).Days;
            if (days < 0)
            {
                throw new LicenseExpiredException();
            }
        }
    }
}
