namespace SolroTo.Licensing.Client.Contracts
{
    /// <summary>
    /// Results an activation can report to the client.
    /// </summary>
    public enum ActivationStatus
    {
        Successful,
        InvalidLicense,
        LockedLicense,
        ActivationCountZero,
        Error,
        InvalidTimeRange
    }
}
