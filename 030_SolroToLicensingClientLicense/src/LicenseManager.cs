/*
 * Holds the in-memory list of license view models and runs the dialogs that pick or activate a
 * license. Initialize fills AllLicenseInformations from the stored files, or with an empty list
 * after a forced wipe, then refreshes version data and runs the offline check. Validate prunes
 * licenses whose activation was deleted, then tries the caller's selected license, the selection
 * dialog and finally the activation dialog. File and service work goes through FlowEntryPoints
 * delegates, so Host.Integrate must run before Initialize, and Initialize must run before
 * Validate.
 */
using SolroTo.Licensing.Client.Contracts;
using SolroTo.Licensing.Client.Contracts.View;
using SolroTo.Licensing.Client.License.Dialogs;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;
using SolroTo.Licensing.Client.Contracts.Data;

namespace SolroTo.Licensing.Client.License
{
    public static class LicenseManager
    {
        /// <summary>
        /// Null until Initialize runs. Validate and the activation path later remove and add
        /// entries.
        /// </summary>
        public static IList<LicenseInformationViewModel> AllLicenseInformations { get; private set; }

        public static void Initialize(bool forceLicenseDeletionBeforeLoading = false)
        {
            if (forceLicenseDeletionBeforeLoading)
            {
                MessageBox.Show("Aufgrund eines Updates der Software müssen die Lizenzen neu runtergeladen werden.", "Update", MessageBoxButtons.OK);
                FlowEntryPoints.RemoveAllLicenseFiles();
                // The list is set empty instead of being read from disk, so
                // CheckNoLicenseAndOffline below will probe the server.
                AllLicenseInformations = new List<LicenseInformationViewModel>();
            }
            else
            {
                var activatedLicenses = FlowEntryPoints.GetAllActivatedLicenses();
                // ToList runs the lazy conversion once here, rather than on every later
                // enumeration.
                AllLicenseInformations = FlowEntryPoints.ConvertToLicenseInformationViewModels(activatedLicenses).ToList();
            }
            // This follows the assignment in both branches, because both this call and the offline
            // check read the new list.
            FlowEntryPoints.UpdateVersionInformations(AllLicenseInformations);
            Host.CheckNoLicenseAndOffline();
        }

        /// <summary>
        /// Returns the license to use, and its id through newSelectedLicenseId, which is empty when
        /// nothing was chosen. Three steps run in order until one succeeds: the stored selection,
        /// the selection dialog, then the activation dialog. Example: if selectedLicenseId names a
        /// valid license, no dialog opens and that license is returned as Successful.
        /// </summary>
        public static ActivationResult Validate(string selectedLicenseId, bool forcedCheckForUpgrade, out string newSelectedLicenseId)
        {
            newSelectedLicenseId = string.Empty;
            ActivationResult result = null;
            if (forcedCheckForUpgrade)
            {
                // The message treats a server version of VersionZero as a failed server
                // connection; the invalidation loop below still runs.
                if (AllLicenseInformations.Any(licenseViewModel => licenseViewModel.CurrentServerVersion.ToString() == Data.Constants.VersionZero))
                    MessageBox.Show("Mindestens eine Lizenz muss gegen die Serverversion verglichen werden, allerdings kann keine Verbindung zum Server aufgebaut werden.", "Verbindungsfehler", MessageBoxButtons.OK);

                foreach (var licenseVm in AllLicenseInformations.ToList())
                {
                    // TrySelectExistingLicense refuses licenses marked invalid here, so the user
                    // must then choose in a dialog.
                    if (licenseVm.HasServerLicenseVersionDifference)
                        licenseVm.IsValid = false;
                }
            }

            bool anyActivationDeleted = false;
            bool deactivateCurrentSelectedLicense = false;
            // Iterates over a copy because entries are removed inside the loop; removing from the
            // list being enumerated would throw InvalidOperationException.
            foreach (var licenseVm in AllLicenseInformations.ToList())
            {
                if (licenseVm.ActivationWasDeleted)
                {
                    anyActivationDeleted = true;
                    if (selectedLicenseId == licenseVm.Id)
                    {
                        deactivateCurrentSelectedLicense = true;
                        // Only the selected license's dat file is deleted, but every deleted
                        // activation loses its stored license and its list entry.
                        FlowEntryPoints.RemoveDatFileFromDisk(licenseVm.DatFileName);
                    }

                    FlowEntryPoints.RemoveLicenseFromDisk(licenseVm.Id, licenseVm.ActivationId);
                    AllLicenseInformations.Remove(licenseVm);
                }
            }

            if (anyActivationDeleted)
            {
                // A single message covers all deletions, and its text depends only on whether the
                // selected license was among them.
                if (deactivateCurrentSelectedLicense)
                    MessageBox.Show("Bei Ihrer selektierten Lizenz wurde die Aktivierung entfernt. Bitte Kontaktieren sie Ihren Administrator und / oder geben Sie die Lizenz erneut ein, wenn dies nicht gewünscht war.", "Aktivierung entfernt", MessageBoxButtons.OK);
                else
                    MessageBox.Show("Bei mindestens einer nicht selektierten Lizenz wurde Ihre Aktivierung entfernt. Bitte Kontaktieren sie Ihren Administrator wenn das nicht gewünscht war.", "Aktivierung entfernt", MessageBoxButtons.OK);
            }

            if (AllLicenseInformations.Any())
            {
                if (TrySelectExistingLicense(selectedLicenseId, ref newSelectedLicenseId, out result))
                    return result;

                // Reached when the stored selection is missing or invalid. If the user cancels
                // this dialog, control falls through to activation below.
                var result2 = SelectLicenseInformation(selectedLicenseId, out newSelectedLicenseId, forcedCheckForUpgrade);
                if (result2.ActivationStatus == ActivationStatus.Successful)
                {
                    FlowEntryPoints.SaveDatFileToDisk(result2.LicenseInformation.DatFile, result2.LicenseInformation.DatFileName);
                    return result2;
                }
            }

            // With an empty list this is the first step, so a user without licenses goes straight
            // to activation.
            if (TryActivateLicense(ref newSelectedLicenseId, out result))
                return result;

            // The activation dialog was cancelled or failed, and newSelectedLicenseId is empty on
            // this path.
            return new ActivationResult { ActivationStatus = ActivationStatus.NotActivated };
        }

        /// <summary>
        /// On success, the new license is converted, warned about if near expiry, appended to the
        /// list, made the selection, and its dat file is written. Otherwise, result carries the
        /// dialog's status and false is returned.
        /// </summary>
        private static bool TryActivateLicense(ref string newSelectedLicenseId, out ActivationResult result)
        {
            var response = ShowLicenseActivationDialog();
            result = new ActivationResult { ActivationStatus = response.Status };

            if (response.Status == ActivationStatus.Successful)
            {
                var licenseInformationViewModel = FlowEntryPoints.ConvertToLicenseInformationViewModel(response.ActivatedLicense);
                ShowDurationWarning(licenseInformationViewModel.EndsAt);

                AllLicenseInformations.Add(licenseInformationViewModel);
                newSelectedLicenseId = licenseInformationViewModel.Id;
                FlowEntryPoints.SaveDatFileToDisk(licenseInformationViewModel.DatFile, licenseInformationViewModel.DatFileName);

                result.LicenseInformation = licenseInformationViewModel;
                return true;
            }

            return false;
        }

        /// <summary>
        /// Wraps the selection dialog. On confirmation it writes the chosen dat file and warns
        /// about a near expiry. It returns the status together with the chosen view model, which is
        /// null if the user cancelled.
        /// </summary>
        private static ActivationResult SelectLicenseInformation(string selectedLicenseId, out string newSelectedLicenseId, bool forceLicenseCheck)
        {
            var result = ShowLicenseInformationSelection(selectedLicenseId, out LicenseInformationViewModel viewModel, forceLicenseCheck);
            newSelectedLicenseId = viewModel?.Id ?? string.Empty;

            if (result == ActivationStatus.Successful && viewModel != null)
            {
                FlowEntryPoints.SaveDatFileToDisk(viewModel.DatFile, viewModel.DatFileName);
                ShowDurationWarning(viewModel.EndsAt);
            }
            return new ActivationResult
            {
                ActivationStatus = result,
                LicenseInformation = viewModel
            };
        }

        /// <summary>
        /// Succeeds only when selectedLicenseId is non-empty, is found in the list and is valid. In
        /// that case it warns about a near expiry, writes the dat file and sets
        /// newSelectedLicenseId. Otherwise it may show the version message, the deleted-activation
        /// message, or both, and returns false with an Error result, leaving newSelectedLicenseId
        /// unchanged.
        /// </summary>
        private static bool TrySelectExistingLicense(string selectedLicenseId, ref string newSelectedLicenseId, out ActivationResult result)
        {
            if (!string.IsNullOrEmpty(selectedLicenseId))
            {
                var licenseInformation = AllLicenseInformations.FirstOrDefault(li => li.Id == selectedLicenseId);
                if (licenseInformation != null && licenseInformation.IsValid)
                {
                    ShowDurationWarning(licenseInformation.EndsAt);
                    newSelectedLicenseId = licenseInformation.Id;

                    FlowEntryPoints.SaveDatFileToDisk(licenseInformation.DatFile, licenseInformation.DatFileName);

                    result = new ActivationResult
                    {
                        ActivationStatus = ActivationStatus.Successful,
                        LicenseInformation = licenseInformation
                    };
                    return true;
                }

                if (licenseInformation != null && licenseInformation.HasProgramVersionInconsistency)
                    ShowProgramVersionOutOfDate();

                if (licenseInformation != null && licenseInformation.ActivationWasDeleted)
                    ShowActivationHasBeenDeleted();
            }

            result = new ActivationResult
            {
                ActivationStatus = ActivationStatus.Error,
                LicenseInformation = null
            };
            return false;
        }

        private static void ShowActivationHasBeenDeleted()
        {
            MessageBox.Show("Ihre Aktivierung wurde entfernt, bitte neu aktivieren oder Kontaktieren sie Ihren Administrator", "Aktivierung Entfernt", MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }

        public static void ShowProgramVersionOutOfDate()
        {
            if (MessageBox.Show("Ihre aktuelle Lizenz benötigt eine höhere Programmversion. Bitte installieren sie ein Update. Hier finden sie die neuste Version: http://product-updates.example/software. Möchten Sie diese Webseite öffnen?", "Veraltete Software", MessageBoxButtons.YesNo) == DialogResult.Yes)
                Process.Start("http://product-updates.example/software");
        }

        /// <summary>
        /// Id-only form of the overload below; the id is empty when the dialog was cancelled.
        /// </summary>
        public static ActivationStatus ShowLicenseInformationSelection(string selectedLicenseId, out string selectedLicenseInformationId, bool forceLicenseCheck)
        {
            var result = ShowLicenseInformationSelection(selectedLicenseId, out LicenseInformationViewModel viewModel, forceLicenseCheck);
            selectedLicenseInformationId = viewModel?.Id ?? string.Empty;
            return result;
        }

        /// <summary>
        /// Refreshes version data before the dialog opens and preselects selectedLicenseId if it is
        /// in the list. Only OK yields Successful with the dialog's selection; any other result
        /// gives Error and null.
        /// </summary>
        public static ActivationStatus ShowLicenseInformationSelection(string selectedLicenseId, out LicenseInformationViewModel selectedLicenseInformation, bool forceLicenseCheck)
        {
            selectedLicenseInformation = null;

            FlowEntryPoints.UpdateVersionInformations(AllLicenseInformations);

            using (var dialog = new LicenseActivationSelectionDialog(forceLicenseCheck))
            {
                var licenseInformation = AllLicenseInformations.FirstOrDefault(li => li.Id == selectedLicenseId);
                if (licenseInformation != null)
                    dialog.SelectedLicenseInformation = licenseInformation;

                dialog.InitializeContent();

                if (dialog.ShowDialog() == DialogResult.OK)
                {
                    selectedLicenseInformation = dialog.SelectedLicenseInformation;
                    return ActivationStatus.Successful;
                }
            }

            return ActivationStatus.Error;
        }

        public static ActivationResponse ShowLicenseActivationDialog()
        {
            // Starts as Error, so closing the dialog without OK reports Error. On OK, the dialog's
            // response is returned whatever its status.
            ActivationResponse response = new ActivationResponse { Status = ActivationStatus.Error };

            using (var dialog = new LicenseActivationDialog())
            {
                if (dialog.ShowDialog() == DialogResult.OK)
                {
                    response = dialog.ActivationResponse;
                }
            }

            return response;
        }

        /// <summary>
        /// Warns when the end date is at most WarningDaysTillInvalidLicense (10) days after UtcNow.
        /// Example: 9.7 days left shows 9, because the int cast truncates; 10.2 days left shows
        /// nothing; an end date 2.5 days past gives -2.5, which also warns and shows -2.
        /// </summary>
        public static void ShowDurationWarning(System.DateTime licenseEndDateTime)
        {
            double daysUntilEnd = (licenseEndDateTime - System.DateTime.UtcNow).TotalDays;

            if (daysUntilEnd <= Constants.WarningDaysTillInvalidLicense)
                MessageBox.Show($"Ihre Lizenz ist nur noch {((int)daysUntilEnd)} Tage gültig!", "Lizenz läuft ab", MessageBoxButtons.OK, MessageBoxIcon.Warning);
        }
    }
}
