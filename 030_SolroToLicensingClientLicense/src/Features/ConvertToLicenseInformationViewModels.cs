/*
 * Maps a sequence of activated licenses to view models by calling, for each one, the
 * single-license converter published in FlowEntryPoints.
 */
using SolroTo.Licensing.Client.Contracts.View;
using System.Linq;
using SolroTo.Licensing.Client.Contracts.Data;
using System.Collections.Generic;

namespace SolroTo.Licensing.Client.License.Features
{
    internal class ConvertToLicenseInformationViewModels
    {
        public static ConvertToLicenseInformationViewModels Create()
        {
            return new ConvertToLicenseInformationViewModels();
        }

        public void Integrate()
        {
            FlowEntryPoints.ConvertToLicenseInformationViewModels = ExecuteFeature;
        }

        /// <summary>
        /// Select is lazy, so nothing is converted until the result is enumerated, as
        /// LicenseManager.Initialize does with ToList.
        /// </summary>
        private IEnumerable<LicenseInformationViewModel> ExecuteFeature(IEnumerable<ActivatedLicense> activatedLicenses)
        {
            return activatedLicenses.Select(activatedLicense => FlowEntryPoints.ConvertToLicenseInformationViewModel(activatedLicense));
        }
    }
}
