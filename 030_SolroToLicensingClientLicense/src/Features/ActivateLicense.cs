/*
 * Registers ExecuteFeature as the FlowEntryPoints.ActivateLicense delegate. When invoked, it takes
 * the client id from FlowEntryPoints, combines it with the form data into an activation request,
 * sends that to the license service and returns the service's response unchanged.
 */
using SolroTo.Licensing.Client.Contracts.Data;
using SolroTo.Licensing.Client.License.FormData;
using SolroTo.Licensing.Client.License.RequestBuilders;

namespace SolroTo.Licensing.Client.License.Features
{
	public class ActivateLicense
	{
		private readonly ILicenseService _licenseService;

		private ActivateLicense(ILicenseService licenseService)
		{
			_licenseService = licenseService;
		}

		public static ActivateLicense Create(ILicenseService licenseService)
		{
			return new ActivateLicense(licenseService);
		}

		public void Integrate()
		{
			FlowEntryPoints.ActivateLicense = ExecuteFeature;
		}

		public ActivationResponse ExecuteFeature(LicenseActivateFormData formData)
		{
			var clientId = FlowEntryPoints.GetClientId();
			var activationRequest = ActivationRequestBuilder.Create(formData, clientId);
			var activationResponse = _licenseService.ActivateLicense(activationRequest);

			return activationResponse;
		}
	}
}
