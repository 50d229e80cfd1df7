/*
 * Registers a parameterless FlowEntryPoints.RemoveAllLicenseFiles delegate that asks the file
 * system adapter for every license file name and passes the whole list to a single
 * TryDeleteLicenseFiles call, leaving failure handling to the adapter.
 */
using SolroTo.Licensing.Client.Contracts.Data;

namespace SolroTo.Licensing.Client.License.Features
{
    public class RemoveAllLicenseFiles
    {
        private readonly ILicenseFileSystemAdapter _licenseFileSystem;

        private RemoveAllLicenseFiles(ILicenseFileSystemAdapter licenseFileSystem)
        {
            _licenseFileSystem = licenseFileSystem;
        }

        public static RemoveAllLicenseFiles Create(ILicenseFileSystemAdapter licenseFileSystem)
        {
            return new RemoveAllLicenseFiles(licenseFileSystem);
        }

        public void Integrate()
        {
            FlowEntryPoints.RemoveAllLicenseFiles = Execute;
        }

        private void Execute()
        {
            var allLicenseFileNames = _licenseFileSystem.GetAllLicenseFileNames();

            _licenseFileSystem.TryDeleteLicenseFiles(allLicenseFileNames);
        }
    }
}
