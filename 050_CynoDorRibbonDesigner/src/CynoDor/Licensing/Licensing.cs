using System;
using System.Linq;
using System.ServiceModel;
using CynoDor.RibbonDesigner;
using CynoDor.RibbonDesigner.LicenseService;
using CynoDor.Shared.Error;

namespace CynoDor.Licensing
{
    /// <summary>
    /// The licence of the Ribbon Designer, asked of the licence service (WCF, endpoint
    /// "LicenseService.ILicenseService" of the program's config) for the customer of the
    /// registration key in the user settings.
    /// </summary>
    public static class Licensing
    {
        public const string AppName = "RibbonDesigner";

        /// <summary>
        /// The licence found by the last check; None until a check passed.
        /// </summary>
        public static LicenseInfo CurrentLicense { get; private set; } = new LicenseInfo(LicenseTypeEnum.None, null);

        /// <summary>
        /// Throws InfoException unless the service holds a valid licence for this program. Null
        /// service: the one the config names.
        /// </summary>
        public static LicenseInfo CheckLicense(ILicenseService service)
        {
            CheckLicenseResultEnum result;
            License license = null;
            try
            {
                service = service ?? new ChannelFactory<ILicenseService>("LicenseService.ILicenseService").CreateChannel();
                var customerId = service.GetCustomerID(UserSettings.Default.RegistrationKey, Environment.MachineName, AppName, null);
                if (!Guid.TryParse(customerId, out var id))
                {
                    result = CheckLicenseResultEnum.NoLicense;
                }
                else
                {
                    license = service.GetLicense(id)?.FirstOrDefault(l => l.AppName.IsEqual(AppName));
                    result = license == null ? CheckLicenseResultEnum.NoLicense
                        : license.ValidTo < DateTime.Today ? CheckLicenseResultEnum.Expired
                        : CheckLicenseResultEnum.Valid;
                }
            }
            catch (Exception ex) when (!(ex is InfoException))
            {
                // A service that cannot be reached gives no licence.
                throw new InfoException(string.Format(RibbonDesigner.TextResources.UiResource.LicenseRefused, ex.Message));
            }
            if (result != CheckLicenseResultEnum.Valid)
                throw new InfoException(string.Format(RibbonDesigner.TextResources.UiResource.LicenseRefused, result));
            CurrentLicense = new LicenseInfo(license.IsTestLicense ? LicenseTypeEnum.TestLicense : LicenseTypeEnum.FullLicense, license.CustomerID.ToString());
            return CurrentLicense;
        }
    }

    /// <summary>
    /// Type of the licence found and the customer it belongs to.
    /// </summary>
    public class LicenseInfo
    {
        public LicenseInfo(LicenseTypeEnum licenseType, string customerId)
        {
            LicenseType = licenseType;
            CustomerId = customerId;
        }

        public LicenseTypeEnum LicenseType { get; }
        public string CustomerId { get; }
        public bool IsTestLicense => LicenseType == LicenseTypeEnum.TestLicense;
    }
}
