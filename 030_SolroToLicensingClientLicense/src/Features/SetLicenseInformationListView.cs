/*
 * Fills a WinForms ListView with one row per license view model, then styles the rows and sets the
 * selection. Execute clears the collection, converts each view model into a row model with days
 * left and formatted text columns, sorts by days left and adds the rows. It then colors rows red
 * or gray, shows one update message box when needed, and restores or picks a selection.
 * forceLicenseCheck decides whether a server version difference counts as a blocker.
 */
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using SolroTo.Licensing.Client.Contracts.View;
using Application = System.Windows.Forms.Application;

namespace SolroTo.Licensing.Client.License.Features
{
    public class SetLicenseInformationListView
    {
        public static SetLicenseInformationListView Create()
        {
            return new SetLicenseInformationListView();
        }

        public void Integrate()
        {
            FlowEntryPoints.SetLicenseInformationListView = Execute;
        }

        private void Execute(IEnumerable<LicenseInformationViewModel> licenseInformations, LicenseInformationViewModel selectedLicenseInformation, ListView.ListViewItemCollection listViewItemCollection, bool forceLicenseCheck)
        {
            // Clearing first lets the method run again on the same list without duplicating rows;
            // the earlier selection survives only through selectedLicenseInformation.
            listViewItemCollection.Clear();
            // Sorting by DaysLeft descending puts the license with the most remaining time first,
            // the row SelectLicenseInformation falls back to; e.g. rows with 40, 5 and -3 days
            // appear in that order.
            var items = licenseInformations
                .Select(licenseInformation => ConvertToViewModel(licenseInformation, forceLicenseCheck))
                .ToList()
                .OrderByDescending(l => l.DaysLeft)
                .Select(ConvertToListViewItem)
                .ToArray();

            listViewItemCollection.AddRange(items);
            // Red marking runs before gray marking, so a row that is both near expiry and invalid
            // or blocked ends up gray.
            MarkNearlyInvalidLicenses(listViewItemCollection);
            MarkInvalidLicenses(listViewItemCollection, forceLicenseCheck);
            ShowVersionDifferenceWarning(listViewItemCollection, forceLicenseCheck);
            SelectLicenseInformation(listViewItemCollection, selectedLicenseInformation);
        }

        private void ShowVersionDifferenceWarning(ListView.ListViewItemCollection listViewItemCollection, bool forceLicenseCheck)
        {
            // Any is true only if forceLicenseCheck is set and at least one row has a server
            // version difference, so the box appears at most once per call, never once per row.
            var shouldNotifyUserAboutNewVersion = listViewItemCollection.OfType<ListViewItem>().Any(item => (item.Tag as LicenseInformationListViewModel)?.HasVersionDifference == true && forceLicenseCheck);

            if(shouldNotifyUserAboutNewVersion)
            {
                MessageBox.Show("Mindestens eine der Lizenzen benötigt eine Aktualisierung.", "Update");
            }
        }

        private void SelectLicenseInformation(ListView.ListViewItemCollection listViewItemCollection, LicenseInformationViewModel selectedLicenseInformation)
        {
            // A missing, invalid or outdated previous selection is not restored; instead the first
            // row is selected only if it is valid and up to date, otherwise every row is
            // deselected.
            if(selectedLicenseInformation == null || !selectedLicenseInformation.IsValid || selectedLicenseInformation.HasServerLicenseVersionDifference)
            {
                if(listViewItemCollection.Count > 0)
                {
                    var selecteListViewItem = listViewItemCollection[0].Tag as LicenseInformationListViewModel;

                    if(selecteListViewItem.IsValid && !selecteListViewItem.HasVersionDifference)
                    {
                        listViewItemCollection[0].Selected = true;
                        return;
                    }
                }

                foreach(ListViewItem item in listViewItemCollection)
                {
                    item.Selected = false;
                }
            }
            else
            {
                // Finds the previous selection by Id and keeps the row position from Select's
                // index overload, since the collection indexer needs an index; if no row has that
                // Id, nothing is selected after the Clear.
                var selectedItemTuple = listViewItemCollection
                    .OfType<ListViewItem>()
                    .Select((item, i) => new
                    {
                        Index = i,
                        Item = item.Tag as LicenseInformationListViewModel
                    })
                    .FirstOrDefault(tuple => tuple.Item.Id == selectedLicenseInformation.Id);

                if(selectedItemTuple == null)
                {
                    return;
                }

                listViewItemCollection[selectedItemTuple.Index].Selected = true;
            }
        }

        private void MarkInvalidLicenses(ListView.ListViewItemCollection listViewItemCollection, bool forceLicenseCheck)
        {
            foreach(ListViewItem listViewItem in listViewItemCollection)
            {
                var index = listViewItemCollection.IndexOf(listViewItem);
                var licenseInformation = listViewItem.Tag as LicenseInformationListViewModel;
                // Null-conditional comparisons make a row whose Tag is not a
                // LicenseInformationListViewModel count as neither invalid nor outdated, so it is
                // not grayed.
                var isInvalid = licenseInformation?.IsValid == false;
                // A server version difference grays the row only when forceLicenseCheck is set;
                // otherwise such rows keep their normal or red color.
                var hasVersionDifference = licenseInformation?.HasVersionDifference == true && forceLicenseCheck;

                if(!isInvalid && !hasVersionDifference)
                {
                    continue;
                }

                listViewItemCollection[index].ForeColor = System.Drawing.Color.Gray;
            }
        }

        private void MarkNearlyInvalidLicenses(ListView.ListViewItemCollection listViewItemCollection)
        {
            foreach(ListViewItem listViewItem in listViewItemCollection)
            {
                var index = listViewItemCollection.IndexOf(listViewItem);
                var daysLeft = (listViewItem.Tag as LicenseInformationListViewModel)?.DaysLeft;
                // daysLeft is an int? and the lifted comparison is false for null; expired
                // licenses have zero or negative days, so they turn red too and are grayed
                // afterwards if invalid.
                var isNearlyInvalid = daysLeft <= Constants.WarningDaysTillInvalidLicense;

                if(isNearlyInvalid)
                {
                    listViewItemCollection[index].ForeColor = System.Drawing.Color.Red;
                }
            }
        }

        /// <summary>
        /// Called through Select's index overload, so it receives the position as a second
        /// argument. The Tag keeps the row model so the marking and selection steps can read it
        /// back, and the sub-item order fixes which column shows which value.
        /// </summary>
        private ListViewItem ConvertToListViewItem(LicenseInformationListViewModel listViewModel, int index)
        {
            var listViewItem = new ListViewItem
            {
                Tag = listViewModel,
                Text = listViewModel.Name
            };

            listViewItem.SubItems.AddRange(new[]
            {
                listViewModel.EmailAddress,
                listViewModel.CompanyName,
                listViewModel.LicenseTypeName,
                listViewModel.LicenseKey,
                listViewModel.ValidationState,
                listViewModel.VersionDifferenceToServer,
                listViewModel.VersionState,
                listViewModel.DatContainerName,
                (listViewModel.HasProgramVersionInconsistency ? "Nein" : "Ja").PadRight(20)
            });

            return listViewItem;
        }

        private LicenseInformationListViewModel ConvertToViewModel(LicenseInformationViewModel viewModel, bool forceUpToDateVersion)
        {
            var daysLeft = CalculateDaysLeft(viewModel.EndsAt, System.DateTime.UtcNow);
            // DatContainerName and CurrentServerVersion are dereferenced here, so both must be
            // non-null for every view model passed in.
            var licenseInformationListViewModel = new LicenseInformationListViewModel
            {
                CompanyName = viewModel.CompanyName,
                LicenseKey = viewModel.LicenseKey,
                EmailAddress = viewModel.EmailAddress,
                LicenseTypeName = viewModel.LicenseTypeName,
                DaysLeft = daysLeft,
                ValidationState = ValidationResult(viewModel.IsValid, daysLeft),
                VersionDifferenceToServer = FormatVersionDifference(viewModel.Version, viewModel.HasServerLicenseVersionDifference, viewModel.CurrentServerVersion),
                IsValid = viewModel.IsValid,
                HasVersionDifference = viewModel.HasServerLicenseVersionDifference,
                VersionState = FormatVersionState(viewModel.HasServerLicenseVersionDifference, forceUpToDateVersion, viewModel.CurrentServerVersion.ToString()),
                Id = viewModel.Id,
                Name = viewModel.Name,
                ActivationId = viewModel.ActivationId,
                DatContainerName = viewModel.DatContainerName.PadRight(28),
                HasProgramVersionInconsistency = viewModel.HasProgramVersionInconsistency
            };

            return licenseInformationListViewModel;
        }

        private string FormatVersionState(bool hasVersionDifference, bool forceUpToDateVersion, string serverVersion)
        {
            // The all-zero server version, shown as no server connection, is checked first, so it
            // wins over any version difference; every result is padded to 25 characters.
            if(serverVersion == "0.0.0.0")
            {
                return "Keine Serververbindung".PadRight(25);
            }

            if(forceUpToDateVersion && hasVersionDifference)
            {
                return "Aktualisierung notwendig".PadRight(25);
            }

            if(!forceUpToDateVersion && hasVersionDifference)
            {
                return "Aktualisierung möglich".PadRight(25);
            }

            return "Up to date".PadRight(25);
        }

        private string FormatVersionDifference(System.Version currentLocalVersion, bool hasVersionDifference, System.Version currentServerVersion)
        {
            if(currentServerVersion.ToString() == "0.0.0.0")
            {
                return $"{currentLocalVersion} -> {currentServerVersion.ToString().Replace("0.0.0.0", "?.?.?.?")}";
            }

            if(hasVersionDifference)
            {
                return $"{currentLocalVersion} -> {currentServerVersion.ToString().Replace("0.0.0.0", "?.?.?.?")}";
            }

            return currentLocalVersion.ToString().PadRight(25);
        }

        private string ValidationResult(bool viewModelIsValid, int daysLeft)
        {
            if(viewModelIsValid)
            {
                // PadRight binds to the literal only, so 12 days gives 12 followed by " Tage"
                // padded to 30 characters, 32 characters in all.
                return daysLeft + " Tage".PadRight(30);
            }
            else
            {
                return "Ungültig".PadRight(30);
            }
        }

        private int CalculateDaysLeft(System.DateTime endsAt, System.DateTime utcNow)
        {
            // The cast truncates toward zero: 2.9 days become 2 and -0.5 days become 0, so a
            // license expired less than a day ago still shows 0 days.
            return (int)endsAt.Subtract(utcNow).TotalDays;
        }
    }
}
