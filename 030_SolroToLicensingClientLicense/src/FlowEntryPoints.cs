/*
 * Static delegate registry through which the licensing features call one another. Each feature's
 * Integrate, run from Host.Integrate, stores one of its methods in a property here. LicenseManager
 * and other features then invoke the property instead of referring to the feature type. The
 * setters are internal, so only this assembly can rewire them. An entry that was never assigned
 * stays null, and invoking it throws NullReferenceException.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using SolroTo.Licensing.Client.Contracts.View;
using SolroTo.Licensing.Client.Contracts.Data;
using SolroTo.Licensing.Client.License.FormData;

namespace SolroTo.Licensing.Client.License
{
    public static class FlowEntryPoints
    {
        internal static Func<IEnumerable<ActivatedLicense>, IEnumerable<LicenseInformationViewModel>> ConvertToLicenseInformationViewModels { get; set; }
        internal static Func<IEnumerable<ActivatedLicense>> GetAllActivatedLicenses { get; set; }
        internal static Action<IEnumerable<LicenseInformationViewModel>> UpdateVersionInformations { get; set; }
        internal static Action<IEnumerable<LicenseInformationViewModel>, LicenseInformationViewModel, ListView.ListViewItemCollection, bool> SetLicenseInformationListView { get; set; }
        internal static Action<string, string> SaveDatFileToDisk { get; set; }
        internal static Action<string> RemoveDatFileFromDisk { get; set; }
        internal static Action<string, string> RemoveLicenseFromDisk { get; set; }
        internal static Action RemoveAllLicenseFiles { get; set; }
        internal static Func<LicenseActivateFormData, ActivationResponse> ActivateLicense { get; set; }
        /// <summary>
        /// Parameters are the license id, then the activation id, matching
        /// DeactivateLicense.ExecuteFeature.
        /// </summary>
        internal static Func<string, string, bool> DeactivateLicense { get; set; }
        internal static Action<ActivatedLicense> SaveLicense { get; set; }
        internal static Func<ActivatedLicense, LicenseInformationViewModel> ConvertToLicenseInformationViewModel { get; set; }
        internal static Func<string> GetClientId { get; set; }
        internal static Func<string, ActivatedLicense> DeserializeActivatedLicense { get; set; }
        internal static Func<string, LicenseInformation> DeserializeLicenseInformationCallback { get; set; }
    }
}
