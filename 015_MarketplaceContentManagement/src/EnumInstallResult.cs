namespace MarketplaceContentManagement
{
    /// <summary>
    /// Determines the outcome of an install attempt
    /// </summary>
    public enum EnumInstallResult
    {
        /// <summary>
        /// Install outcomes; AlreadyInstalled is kept apart from Failed so callers can tell them
        /// apart.
        /// </summary>
        Successful,
        AlreadyInstalled,
        Failed
    }

    /// <summary>
    /// Determines the kind of error that occurred while installing.
    /// </summary>
    public enum EnumErrorType
    {
        InstallFailed,
        CopyFileIssue,
        UnableToTerminateRunningApp,
        Unknown

    }
}
