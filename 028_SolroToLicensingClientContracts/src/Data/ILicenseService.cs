/*
 * Remote licence operations: activate from a request, look up a licence's version, query an
 * activation, and deactivate one.
 */
namespace SolroTo.Licensing.Client.Contracts.Data
{
    public interface ILicenseService
    {
        ActivationResponse ActivateLicense(ActivationRequest request);
        string GetLicenseVersion(string licenseInformationId);
        bool GetActivationStatus(string activationId);
        bool DeactivateLicense(string activationId, string licenseId);
    }
}
