namespace SolroTo.Licensing.Client.Contracts
{
    /// <summary>
    /// Results an activation can report to the client. One set for the server's JSON (by name) and
    /// the client: Successful also marks a valid selected licence; NotActivated is client-side only.
    /// </summary>
    public enum ActivationStatus
    {
        Successful,
        InvalidLicense,
        LockedLicense,
        ActivationCountZero,
        Error,
        InvalidTimeRange,
        NotActivated
    }
}
