/*
 * Loads one stored activated license by reading the file's text through the license file system
 * adapter and parsing it as JSON with Newtonsoft.Json. Host.Integrate passes in the same
 * isolated-storage adapter that it gives to the features that save and remove licenses.
 */
using SolroTo.Licensing.Client.Contracts.Data;
using Newtonsoft.Json;

namespace SolroTo.Licensing.Client.License.Features
{
    internal class DeserializeActivatedLicense
    {
        private readonly ILicenseFileSystemAdapter _licenseFileSystem;

        private DeserializeActivatedLicense(ILicenseFileSystemAdapter licenseFileSystem)
        {
            _licenseFileSystem = licenseFileSystem;
        }

        public static DeserializeActivatedLicense Create(ILicenseFileSystemAdapter licenseFileSystem)
        {
            return new DeserializeActivatedLicense(licenseFileSystem);
        }

        public void Integrate()
        {
            FlowEntryPoints.DeserializeActivatedLicense = ExecuteFeature;
        }

        private ActivatedLicense ExecuteFeature(string fileName)
        {
            var content = _licenseFileSystem.ReadAllTextFromActivatedLicenseFile(fileName);
            // Malformed JSON makes Newtonsoft throw a JsonException-derived error, which is not
            // caught here.
            return JsonConvert.DeserializeObject<ActivatedLicense>(content);
        }
    }
}
