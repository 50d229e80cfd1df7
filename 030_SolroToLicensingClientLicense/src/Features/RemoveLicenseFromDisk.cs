/*
 * Registers a delegate that deletes stored activations matching a license id and an activation id.
 * Each license file is read through the adapter, parsed as JSON into an ActivatedLicense, and its
 * inner LicenseInformation string is deserialized to compare the ids.
 */
using SolroTo.Licensing.Client.Contracts.Data;
using SolroTo.Licensing.Client.License.Extensions;
using Newtonsoft.Json;

namespace SolroTo.Licensing.Client.License.Features
{
	public class RemoveLicenseFromDisk
	{
		private readonly ILicenseFileSystemAdapter _licenseFileSystem;

		private RemoveLicenseFromDisk(ILicenseFileSystemAdapter licenseFileSystem)
		{
			_licenseFileSystem = licenseFileSystem;
		}

		public static RemoveLicenseFromDisk Create(ILicenseFileSystemAdapter licenseFileSystem)
		{
			return new RemoveLicenseFromDisk(licenseFileSystem);
		}

		public void Integrate()
		{
			FlowEntryPoints.RemoveLicenseFromDisk = Execute;
		}

		private void Execute(string licenseId, string activationId)
		{
			var fileNames = _licenseFileSystem.GetAllLicenseFileNames();

			foreach(var fileName in fileNames)
			{
				var fileContent = _licenseFileSystem.ReadAllTextFromActivatedLicenseFile(fileName);
				var activatedLicense = JsonConvert.DeserializeObject<ActivatedLicense>(fileContent);
				var licenseInformation = activatedLicense.LicenseInformation.DeserializeLicenseInformation();

				// Both ids must match: a file with the right license id but another activation
				// stays, and every matching file is deleted, not just the first.
				if(licenseInformation.Id != licenseId || licenseInformation.ActivationId != activationId)
				{
					continue;
				}

				_licenseFileSystem.TryDeleteLicenseFiles(new[] { fileName });
			}
		}
	}
}
