using System;
using System.Linq;

namespace CynoDor.Licensing
{
    /// <summary>
    /// Type of license
    /// </summary>
    public enum LicenseTypeEnum
    {
        /// <summary>
        /// None is the default value, so an unset license type reads as no license rather than a
        /// test or full one.
        /// </summary>
        None, TestLicense, FullLicense
    }

    /// <summary>
    /// Possible working modes
    /// </summary>
    public enum WorkingModeEnum
    {
        /// <summary>
        /// Create test-license
        /// </summary>
        CreateTestLicense,
        /// <summary>
        /// Update the license settings from server
        /// </summary>
        UpdateLincenses,
        /// <summary>
        /// User has entered a registration key and will activate it.
        /// </summary>
        ActivateRegistrationKey
    }

    /// <summary>
    /// Results of the result-method
    /// </summary>
    public enum CheckLicenseResultEnum
    {
        /// <summary>
        /// Valid license
        /// </summary>
        Valid = 0,
        /// <summary>
        /// No license was found for this customer or server.
        /// </summary>
        NoLicense = 1,
        /// <summary>
        /// A license exists but its validity has run out.
        /// </summary>
        Expired = 2,
        /// <summary>
        /// The license data could not be read or is inconsistent.
        /// </summary>
        Faulty = 3
    }
}
