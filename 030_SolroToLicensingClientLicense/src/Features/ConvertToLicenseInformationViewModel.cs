/*
 * Validates one activated license and maps it to a view model, registered as
 * FlowEntryPoints.ConvertToLicenseInformationViewModel. Rules are gathered into one list: the
 * activated license's signature, the start and end dates against the current UTC time, the client
 * id, the dat file signature, and the server version against the program version. Validity and the
 * two version flags are then read from that combined list.
 */
using System.Linq;
using AutoMapper;
using SolroTo.Licensing.Client.Contracts.Data;
using SolroTo.Licensing.Client.Contracts.View;
using SolroTo.Licensing.Client.License.Extensions;
using SolroTo.Licensing.Client.License.RuleEngine;

namespace SolroTo.Licensing.Client.License.Features
{
	public class ConvertToLicenseInformationViewModel
	{
		private readonly ILicenseEncryption _licenseEncryption;
		private readonly System.Version _programVersion;

		public ConvertToLicenseInformationViewModel(ILicenseEncryption licenseEncryption, System.Version programVersion)
		{
			_licenseEncryption = licenseEncryption;
			_programVersion = programVersion;
		}

		public static ConvertToLicenseInformationViewModel Create(ILicenseEncryption licenseEncryption, System.Version programVersion)
		{
			return new ConvertToLicenseInformationViewModel(licenseEncryption, programVersion);
		}

		public void Integrate()
		{
			FlowEntryPoints.ConvertToLicenseInformationViewModel = ExecuteFeature;
		}

		private LicenseInformationViewModel ExecuteFeature(ActivatedLicense activatedLicense)
		{
			var ruleSet = Rule.CreateRuleSet().ToList();

			ruleSet.AddSignatureMustBeValidRule(activatedLicense, _licenseEncryption);

			var licenseInformation = activatedLicense.LicenseInformation.DeserializeLicenseInformation();

			ruleSet.AddDateMustBeValidRule(licenseInformation.StartsAt, licenseInformation.EndsAt, System.DateTime.UtcNow);
			ruleSet.AddClientIdMustBeCorrectRule(licenseInformation.ClientId);
			ruleSet.AddDatFileSignatureMustBeValidRule(licenseInformation.DatFile, licenseInformation.DatFileSignature, _licenseEncryption);

			var viewModel = Mapper.Map<LicenseInformationViewModel>(licenseInformation);

			// Added after mapping because it reads CurrentServerVersion from the mapped view model
			// rather than from the deserialized license data.
			ruleSet.AddVersionMustBeLowerOrEqualProgramVersion(viewModel.CurrentServerVersion, _programVersion);
			// IsValid needs every rule in the list to pass, while each flag below is true only
			// when some rule failed for that specific reason.
			viewModel.IsValid = ruleSet.AreValid();
			viewModel.HasServerLicenseVersionDifference = ruleSet.AreInvalidForReason(NegativeResultReason.OutdatedLicenseVersion);
			viewModel.HasProgramVersionInconsistency = ruleSet.AreInvalidForReason(NegativeResultReason.OutdatedProgramVersion);

			return viewModel;
		}
	}
}
