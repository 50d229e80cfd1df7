/*
 * Lists every license file in storage and deserializes the files into activated licenses.
 * LicenseManager.Initialize calls this through FlowEntryPoints and hands the result to
 * ConvertToLicenseInformationViewModels.
 */
using System.Collections.Generic;
using SolroTo.Licensing.Client.Contracts.Data;
using SolroTo.Licensing.Client.License.Extensions;

namespace SolroTo.Licensing.Client.License.Features
{
    public class GetAllActivatedLicenses
    {
        private readonly ILicenseFileSystemAdapter _licenseFileSystem;

        private GetAllActivatedLicenses(ILicenseFileSystemAdapter licenseFileSystem)
        {
            _licenseFileSystem = licenseFileSystem;
        }

        public static GetAllActivatedLicenses Create(ILicenseFileSystemAdapter licenseFileSystem)
        {
            return new GetAllActivatedLicenses(licenseFileSystem);
        }

        public void Integrate()
        {
            FlowEntryPoints.GetAllActivatedLicenses = ExecuteFeature;
        }

        public IEnumerable<ActivatedLicense> ExecuteFeature()
        {
            var allLicenseFileNames = _licenseFileSystem.GetAllLicenseFileNames();
            // The file names are fetched again on each invocation, so the result reflects the
            // files present at the moment of the call.
            return allLicenseFileNames.DeserializeAllActivatedLicenses();
        }
    }
}
