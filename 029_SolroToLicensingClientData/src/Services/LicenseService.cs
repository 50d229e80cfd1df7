/*
 * Sends licensing requests to a web API through a WebClient whose base address must already be
 * set, since every URI here is relative. Failures mostly become a fallback value (null,
 * VersionZero or false). In ActivateLicense only the parsing is guarded, so errors from the upload
 * itself reach the caller.
 */
using System;
using System.Net;
using SolroTo.Licensing.Client.Contracts.Data;
using Newtonsoft.Json;

namespace SolroTo.Licensing.Client.Data.Services
{
    public class LicenseService : ILicenseService
    {
        private readonly WebClient _client;

        public LicenseService(WebClient client)
        {
            _client = client;
        }

        public ActivationResponse ActivateLicense(ActivationRequest request)
        {
            var serializedRequest = JsonConvert.SerializeObject(request);
            _client.Headers.Add("Content-Type", "application/json; charset=utf-8");
            var result = _client.UploadString("api/activation", serializedRequest);
            ActivationResponse response;
            try
            {
                // A reply that is not valid JSON for ActivationResponse makes the method return
                // null.
                response = JsonConvert.DeserializeObject<ActivationResponse>(result);
            }
            catch (Exception)
            {
                //could not Deserialize
                response = null;
            }
            return response;
        }

        public string GetLicenseVersion(string licenseInformationId)
           {
               try
               {
                   return _client.DownloadString("api/licenseinformation/VersionById/" + licenseInformationId);
               }
               catch (Exception)
               {
                   return Constants.VersionZero; //return 0 for fail
               }
           }

        public bool GetActivationStatus(string activationId)
        {
            try
            {
                // The reply must read "true" or "false"; any other text or a network error gives
                // false, so false means either inactive or unknown.
                return bool.Parse(_client.DownloadString("api/activation/" + activationId));
            }
            catch (Exception)
            {
                return false;
            }
        }

        public bool DeactivateLicense(string activationId, string licenseId)
        {
            try
            {
                // UploadString with method "DELETE" and an empty body sends a DELETE request, and
                // its reply is parsed like the status call.
                var response = _client.UploadString("api/activation/" + activationId + "/ForLicense/" + licenseId, "DELETE", "");
                return bool.Parse(response);
            }
            catch (Exception)
            {
                return false;
            }
        }
    }
}
