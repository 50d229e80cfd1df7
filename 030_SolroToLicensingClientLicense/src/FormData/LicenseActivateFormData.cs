/*
 * Holds the user's activation form entries, which ActivationRequestBuilder copies into an
 * ActivationRequest.
 */
namespace SolroTo.Licensing.Client.License.FormData
{
    public class LicenseActivateFormData
    {
        public string Name { get; set; }
        public string CompanyName { get; set; }
        public string EmailAddress { get; set; }
        public string LicenseKey { get; set; }
    }
}
