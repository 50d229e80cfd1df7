/*
 * Registers a FlowEntryPoints.SaveLicense delegate that hands an activated license straight to the
 * file system adapter's WriteActivatedLicenseToDisk, with no checks in between; the adapter
 * decides where and how it is written.
 */
using SolroTo.Licensing.Client.Contracts.Data;

namespace SolroTo.Licensing.Client.License.Features
{
    public class SaveLicense
    {
        private readonly ILicenseFileSystemAdapter _licenseFileSystem;

        private SaveLicense(ILicenseFileSystemAdapter licenseFileSystem)
        {
            _licenseFileSystem = licenseFileSystem;
        }

        public static SaveLicense Create(LicenseEncryption licenseEncryption, ILicenseFileSystemAdapter licenseFileSystem)
        {
            return new SaveLicense(licenseFileSystem);
        }

        public void Integrate()
        {
            FlowEntryPoints.SaveLicense = ExecuteFeature;
        }

        private void ExecuteFeature(ActivatedLicense activatedLicense)
        {
	        _licenseFileSystem.WriteActivatedLicenseToDisk(activatedLicense);
        }
    }
}
