namespace Telbebex.Hardware.Dongles
{
    /// <summary>
    /// The outcome of RegistrationManager.CheckRegistrationMiniDongle.
    /// </summary>
    public enum EDongleCheckResult
    {
        /// <summary>No dongle is attached.</summary>
        DongleNotFound,
        /// <summary>The dongle holds a valid licence for the product.</summary>
        Licensed,
        /// <summary>The licence ends within five days.</summary>
        ExpiresIn5Days,
        /// <summary>The licence has ended.</summary>
        Expired,
        /// <summary>The running version is newer than the licensed one.</summary>
        UnsupportedVersion,
        /// <summary>The licence server has not renewed the cached licence for seven days.</summary>
        NoInternetConnection,
        /// <summary>The dongle was unplugged, is another one, or holds no licence for the product.</summary>
        DongleAbsent
    }
}
