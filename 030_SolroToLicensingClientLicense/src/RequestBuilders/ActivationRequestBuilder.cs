/*
 * Builds an ActivationRequest from the activation form entries plus a client id.
 */
using SolroTo.Licensing.Client.Contracts.Data;
using SolroTo.Licensing.Client.License.FormData;

namespace SolroTo.Licensing.Client.License.RequestBuilders
{
    public class ActivationRequestBuilder
    {
        /// <summary>
        /// Fields map one to one by name, and a null formData throws NullReferenceException.
        /// </summary>
        public static ActivationRequest Create(LicenseActivateFormData formData, string clientId)
        {
            return new ActivationRequest
            {
                ClientId = clientId,
                CompanyName = formData.CompanyName,
                EmailAddress = formData.EmailAddress,
                LicenseKey = formData.LicenseKey,
                Name = formData.Name,
            };
        }
    }
}
