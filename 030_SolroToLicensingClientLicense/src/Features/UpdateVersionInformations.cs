/*
 * Refreshes server-side version and activation state on existing license view models in place,
 * registered as FlowEntryPoints.UpdateVersionInformations. For each model it asks the license
 * service for the license's version and, when the server answers, whether its activation still
 * exists, then rechecks the version rules and updates IsValid and the two version flags.
 */
using System.Collections.Generic;
using System.Linq;
using SolroTo.Licensing.Client.Contracts.Data;
using SolroTo.Licensing.Client.Contracts.View;
using SolroTo.Licensing.Client.License.Extensions;
using SolroTo.Licensing.Client.License.RuleEngine;

namespace SolroTo.Licensing.Client.License.Features
{
	public class UpdateVersionInformations
	{
		private readonly ILicenseService _licenseService;
		private readonly System.Version _programVersion;

		private UpdateVersionInformations(ILicenseService licenseService, System.Version programVersion)
		{
			_licenseService = licenseService;
			_programVersion = programVersion;
		}

		public static UpdateVersionInformations Create(ILicenseService licenseService, System.Version version)
		{
			return new UpdateVersionInformations(licenseService, version);
		}

		public void Integrate()
		{
			FlowEntryPoints.UpdateVersionInformations = Execute;
		}

		private void Execute(IEnumerable<LicenseInformationViewModel> licenseInformations)
		{
			foreach(var licenseInformation in licenseInformations)
			{
				UpdateVersionInformation(licenseInformation);
			}
		}

		private void UpdateVersionInformation(LicenseInformationViewModel licenseInformationViewModel)
		{
			var licenseVersion = _licenseService.GetLicenseVersion(licenseInformationViewModel.Id);

			// The all-zero version, shown in the list as no server connection, only replaces
			// CurrentServerVersion; validity, flags and the activation check are skipped.
			if(licenseVersion == "0.0.0.0")
			{
				licenseInformationViewModel.CurrentServerVersion = System.Version.Parse(licenseVersion);
				return;
			}

			var activationIsValid = _licenseService.GetActivationStatus(licenseInformationViewModel.ActivationId);

			// A deleted activation marks the model invalid and returns before CurrentServerVersion
			// is updated, so the previous server version stays on the model.
			if(!activationIsValid)
			{
				licenseInformationViewModel.IsValid = false;
				licenseInformationViewModel.ActivationWasDeleted = true;
				return;
			}

			// Version.Parse throws for a malformed version string returned by the service.
			licenseInformationViewModel.CurrentServerVersion = System.Version.Parse(licenseVersion);

			var ruleSet = Rule.CreateRuleSet().ToList();

			// The first rule checks the license's own Version against the server version and the
			// second checks the server version against this program's version; each flag below
			// reads one failure reason.
			ruleSet.AddVersionMustBeServerVersionRule(licenseInformationViewModel.Version, licenseInformationViewModel.CurrentServerVersion);
			ruleSet.AddVersionMustBeLowerOrEqualProgramVersion(licenseInformationViewModel.CurrentServerVersion, _programVersion);

			licenseInformationViewModel.HasServerLicenseVersionDifference = ruleSet.AreInvalidForReason(NegativeResultReason.OutdatedLicenseVersion);
			licenseInformationViewModel.HasProgramVersionInconsistency = ruleSet.AreInvalidForReason(NegativeResultReason.OutdatedProgramVersion);
			// The version rules are added to the earlier result, so a false from the signature,
			// date or client checks is kept while the server is reachable.
			licenseInformationViewModel.IsValid = licenseInformationViewModel.IsValid && ruleSet.AreValid();
		}
	}
}
