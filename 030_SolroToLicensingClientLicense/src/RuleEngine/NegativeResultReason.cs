/*
 * Names the reasons a license check fails: outdated versions, invalid signatures, client id or
 * date.
 */
namespace SolroTo.Licensing.Client.License.RuleEngine
{
    public enum NegativeResultReason
    {
        OutdatedLicenseVersion,
        OutdatedProgramVersion,
        DatFileSignatureInvalid,
        ClientIdIsInvalid,
        DateIsInvalid,
        LicenseSignatureInvalid
    }
}
