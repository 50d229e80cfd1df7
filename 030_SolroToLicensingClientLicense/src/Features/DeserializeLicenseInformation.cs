/*
 * Decodes a Base64 string that holds UTF-8 JSON into a LicenseInformation, and publishes this as
 * FlowEntryPoints.DeserializeLicenseInformationCallback.
 */
using SolroTo.Licensing.Client.Contracts.Data;
using Newtonsoft.Json;
using System;
using System.Text;

namespace SolroTo.Licensing.Client.License.Features
{
    internal class DeserializeLicenseInformation
    {
        public static DeserializeLicenseInformation Create()
        {
            return new DeserializeLicenseInformation();
        }

        public void Integrate()
        {
            FlowEntryPoints.DeserializeLicenseInformationCallback = ExecuteFeature;
        }

        public LicenseInformation ExecuteFeature(string licenseInformation)
        {
            // Text that is not valid Base64 throws FormatException here, before any JSON parsing.
            var result = Convert.FromBase64String(licenseInformation);
            return JsonConvert.DeserializeObject<LicenseInformation>(Encoding.UTF8.GetString(result));
        }
    }
}
