/*
 * Builds and checks an add-in license that round-trips through one encrypted string. One factory
 * takes a customer id, add-in name and optional expiry. The other takes an encrypted key, decrypts
 * it into a License XML element and fills the same private fields. EncryptedCode rebuilds and
 * encrypts that XML on every read, and CheckLicense compares the stored add-in name and expiry
 * with the caller's.
 */
using System;
using System.Xml.Linq;
using CynoDor.Shared.Tools;

namespace CynoDor.Gis.MapInfo64
{
    public class RibbonSdkLicense
    {
        private const string EncrpytionKey = "CHANGEME";
        /// <summary>
        /// Used both to write and to parse ValidTo, so stored strings must match this exact pattern
        /// or ParseExact throws.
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

        public string EncryptedCode
        {
            get
            {
                var xml = new XElement("License",
                    new XElement("CustomerId", CustomerId),
                    new XElement("AddInName", AddInName),
                    new XElement("ValidTo", ValidToString)).ToString();

                return Security.Encrypt(xml, EncrpytionKey);
            }
            private set
            {
                // A null or empty key leaves every field unset, so ValidTo then reads as null.
                if (!string.IsNullOrEmpty(value))
                {
                    var xml = XElement.Parse(Security.Decrypt(value, EncrpytionKey));
                    CustomerId = xml.Element("CustomerId")?.Value;
                    AddInName = xml.Element("AddInName")?.Value;
                    ValidToString = xml.Element("ValidTo")?.Value;
                }
            }
        }

        private string CustomerId { get; set; }
        private string AddInName { get; set; }
        private string ValidToString { get; set; }

        public DateTime? ValidTo
        {
            get
            {
                if (!string.IsNullOrEmpty(ValidToString))
                {
                    return DateTime.ParseExact(ValidToString, DateFormat, null);
                }

                return null;
            }
            set
            {
                // A null expiry is stored as an empty string, which the getter reads back as null,
                // meaning no expiry.
                ValidToString = value.HasValue ? value.Value.ToString(DateFormat) : string.Empty;
            }
        }

        public void CheckLicense(string addInName)
        {
            // Both names are lowercased before comparing, so a difference only in case still
            // passes.
            if (AddInName.ToLower() != addInName.ToLower())
            {
                throw new LicenseInvalidException();
            }

            // With no expiry the count is int.MaxValue and never goes negative. TimeSpan.Days
            // truncates toward zero, so a gap of -0.5 days gives 0 and passes; only a gap of a
            // full day or more before today's midnight gives a negative count.
            var remainingVaidDays = ValidTo.HasValue ? (ValidTo.Value - DateTime.Now.Date).Days : int.MaxValue;
            if (remainingVaidDays < 0)
            {
                throw new LicenseExpiredException();
            }
        }
    }
}
