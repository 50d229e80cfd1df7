/*
 * Publishes license deactivation through FlowEntryPoints, forwarding each request to the license
 * service given to Create and returning the service's success flag.
 */
using SolroTo.Licensing.Client.Contracts.Data;

namespace SolroTo.Licensing.Client.License.Features
{
    public class DeactivateLicense
    {
        private readonly ILicenseService _licenseService;

        private DeactivateLicense(ILicenseService licenseService)
        {
            _licenseService = licenseService;
        }

        public static DeactivateLicense Create(ILicenseService licenseService)
        {
            return new DeactivateLicense(licenseService);
        }

        public void Integrate()
        {
            FlowEntryPoints.DeactivateLicense = ExecuteFeature;
        }

        public bool ExecuteFeature(string licenseId, string activationId)
        {
            // The service receives the activation id first, which is the reverse of this method's
            // parameter order.
            return _licenseService.DeactivateLicense(activationId, licenseId);
        }
    }
}
