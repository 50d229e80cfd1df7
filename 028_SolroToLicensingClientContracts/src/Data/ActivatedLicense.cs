/*
 * Holds activated licence text together with its signature, both as strings.
 */
namespace SolroTo.Licensing.Client.Contracts.Data
{
    public class ActivatedLicense
    {
        public string LicenseInformation { get; set; }
        public string Signature { get; set; }
    }
}
