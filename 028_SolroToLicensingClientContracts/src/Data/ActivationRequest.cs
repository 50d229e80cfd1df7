/*
 * Carries the client identity, contact details and licence key sent when requesting a licence
 * activation.
 */
namespace SolroTo.Licensing.Client.Contracts.Data
{
    public class ActivationRequest
    {
        public string ClientId { get; set; }
        public string CompanyName { get; set; }
        public string EmailAddress { get; set; }
        public string Name { get; set; }
        public string LicenseKey { get; set; }
    }
}
