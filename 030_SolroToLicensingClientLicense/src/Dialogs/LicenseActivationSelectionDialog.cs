/*
 * Shows a modal list of every known license so the user can pick one, and lets them add, update or
 * remove licenses from it. InitializeContent fills the list from
 * LicenseManager.AllLicenseInformations and must run again after any change to that collection.
 * Selecting a row sets SelectedLicenseInformation, which the add, update and remove handlers read
 * and replace, and decides which buttons are enabled. Update and remove call the server through
 * FlowEntryPoints, change license files on disk, and then reload LicenseManager before the list is
 * rebuilt.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using SolroTo.Licensing.Client.Contracts.View;
using SolroTo.Licensing.Client.License.Extensions;
using SolroTo.Licensing.Client.License.FormData;

namespace SolroTo.Licensing.Client.License.Dialogs
{
    public class LicenseActivationSelectionDialog : Form
    {
        /// <summary>
        /// Passed unchanged to the list-filling call each time the content is rebuilt.
        /// </summary>
        private readonly bool _forceLicenseCheck;
        private IContainer components;
        private ListView licenseInformationListView;
        private Label label1;

        /// <summary>
        /// Index of the column sorted last; -1 matches no column, so the first click on any column
        /// always starts ascending.
        /// </summary>
        private int _sortColumn = -1;
        private bool _offline;
        private ColumnHeader nameHeader;
        private ColumnHeader companyHeader;
        private ColumnHeader emailHeader;
        private Button addButton;
        private Button okButton;
        private PictureBox logo;
        private ColumnHeader licenseTypeHeader;
        private ColumnHeader licenseHeader;
        private ColumnHeader timeLeftHeader;
        private Button licenseUpdateButton;
        private ColumnHeader versionHeader;
        private ColumnHeader updateHeader;
        private ColumnHeader datContainerHeader;
        private Label softwareVersionLabel;
        private ColumnHeader softwareVersionHeader;
        private Button licenseRemoveButton;

        /// <summary>
        /// Callers may set this before InitializeContent to preselect a license; the selection, add
        /// and update handlers overwrite it.
        /// </summary>
        public LicenseInformationViewModel SelectedLicenseInformation { get; set; }

        public LicenseActivationSelectionDialog(bool forceLicenseCheck)
        {
            _forceLicenseCheck = forceLicenseCheck;
            InitializeComponent();
            softwareVersionLabel.Text = softwareVersionLabel.Text.Replace("{0}", Assembly.GetEntryAssembly().GetName().Version.ToString());
        }

        public void InitializeContent()
        {
            // Stays disabled until a selection event finds a usable license.
            okButton.Enabled = false;
            FlowEntryPoints.SetLicenseInformationListView((IEnumerable<LicenseInformationViewModel>) LicenseManager.AllLicenseInformations, SelectedLicenseInformation, licenseInformationListView.Items, _forceLicenseCheck);
            licenseInformationListView.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent);
            _offline = SelectedLicenseInformation != null && SelectedLicenseInformation.CurrentServerVersion == Version.Parse("0.0.0.0");
        }

        private void licenseInformationListView_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            _offline = SelectedLicenseInformation != null && SelectedLicenseInformation.CurrentServerVersion == Version.Parse("0.0.0.0");
            // Deselection events change nothing, so the buttons keep their last state.
            if (e.IsSelected)
            {
                var selectedListViewModel = e.Item.Tag as LicenseInformationListViewModel;
                // Maps the row back to its view model by ActivationId; the result is null when no
                // license matches.
                SelectedLicenseInformation = LicenseManager.AllLicenseInformations.FirstOrDefault(license => license.ActivationId == selectedListViewModel.ActivationId);
                // OK needs a valid license with no server license version difference and no
                // program version inconsistency; comparing with != true treats a null flag as no
                // problem.
                okButton.Enabled = SelectedLicenseInformation?.IsValid ?? false;
                okButton.Enabled = okButton.Enabled && SelectedLicenseInformation?.HasServerLicenseVersionDifference != true;
                okButton.Enabled = okButton.Enabled && SelectedLicenseInformation?.HasProgramVersionInconsistency != true;
                // While offline, all three server-related buttons are disabled.
                addButton.Enabled = !_offline;
                licenseUpdateButton.Enabled = !_offline;
                licenseRemoveButton.Enabled = !_offline;
            }
        }

        private void okButton_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.OK;
            Close();
        }

        private void addButton_Click(object sender, EventArgs e)
        {
            var result = LicenseManager.ShowLicenseActivationDialog();

            if (result.Status == Contracts.ActivationStatus.Successful)
            {
                LicenseInformationViewModel newLicense = FlowEntryPoints.ConvertToLicenseInformationViewModel(result.ActivatedLicense);

                // An activated license that is not valid is dropped and is never added to the
                // list.
                if (newLicense.IsValid)
                {
                    LicenseManager.AllLicenseInformations.Add(newLicense);
                    SelectedLicenseInformation = newLicense;
                    // Rebuilding the list also disables OK again, so the user has to select a row
                    // before confirming.
                    InitializeContent();
                }
            }
        }

        private void licenseUpdateButton_Click(object sender, EventArgs e)
        {
            // When the license needs a newer program, the user is offered the download page and no
            // server call is made.
            if (SelectedLicenseInformation.HasProgramVersionInconsistency)
            {
                var result = MessageBox.Show("Ihre aktuelle Lizenz benötigt eine höhere Programmversion. Bitte installieren sie ein Update. Hier finden sie die neuste Version: http://updates.example/software. Möchten Sie diese Webseite öffnen?", "Veraltete Software", MessageBoxButtons.YesNo);
                if (result == DialogResult.Yes)
                {
                    Process.Start("http://updates.example/software");
                }
                return;
            }

            LicenseActivateFormData formData = new LicenseActivateFormData
            {
                Name = SelectedLicenseInformation.Name,
                CompanyName = SelectedLicenseInformation.CompanyName,
                EmailAddress = SelectedLicenseInformation.EmailAddress,
                LicenseKey = SelectedLicenseInformation.LicenseKey
            };

            Contracts.Data.ActivationResponse response = null;

            // Any exception from activation is reported as a connection problem, and nothing on
            // disk is changed.
            try
            {
                response = FlowEntryPoints.ActivateLicense(formData);
            }
            catch (Exception)
            {
                MessageBox.Show("Fehler beim Aktivieren der Lizenz. Es besteht keine Internetverbindung oder der Lizenzserver ist nicht online", "Aktivierungsfehler", MessageBoxButtons.OK);
                return;
            }            

            if (response.Status.ToDialogResult() == DialogResult.OK)
            {
                var newLicense = FlowEntryPoints.ConvertToLicenseInformationViewModel(response.ActivatedLicense);

                if (newLicense.IsValid)
                {
                    // Order matters: old files are removed and the new license saved before
                    // LicenseManager reloads, so the reloaded list holds the new license, which is
                    // then found again by its ActivationId.
                    FlowEntryPoints.RemoveLicenseFromDisk(SelectedLicenseInformation.Id, newLicense.ActivationId);
                    FlowEntryPoints.SaveLicense(response.ActivatedLicense);
                    LicenseManager.Initialize(false);
                    SelectedLicenseInformation = LicenseManager.AllLicenseInformations.FirstOrDefault(license => license.ActivationId == newLicense.ActivationId);                    
                    InitializeContent();
                }
            }
        }

        private void licenseInformationListView_ColumnClick(object sender, ColumnClickEventArgs e)
        {
            // A new column sorts ascending and a repeated click on the same column toggles the
            // order, e.g. clicking column 2 twice gives ascending then descending.
            if (e.Column != _sortColumn)
            {
                _sortColumn = e.Column;
                licenseInformationListView.Sorting = SortOrder.Ascending;
            }
            else
            {
                if (licenseInformationListView.Sorting == SortOrder.Ascending)
                    licenseInformationListView.Sorting = SortOrder.Descending;
                else
                    licenseInformationListView.Sorting = SortOrder.Ascending;
            }

            licenseInformationListView.Sort();

            // Setting ListViewItemSorter sorts the list again, this time with a comparer for the
            // clicked column and the chosen order.
            licenseInformationListView.ListViewItemSorter = new ListViewItemComparer(e.Column, licenseInformationListView.Sorting);
        }

        private void licenseRemoveButton_Click(object sender, EventArgs e)
        {
            if (SelectedLicenseInformation != null)
            {
                // The server is asked to deactivate first; if that fails, the local files are left
                // in place.
                var success = FlowEntryPoints.DeactivateLicense(SelectedLicenseInformation.Id, SelectedLicenseInformation.ActivationId);

                if (!success)
                {
                    MessageBox.Show("Fehler beim Deaktivieren der Lizenz. Es besteht keine Internetverbindung oder der Lizenzserver ist nicht online", "Deaktivierungsfehler", MessageBoxButtons.OK);
                    return;
                }

                // Removes the license's dat file and license entry, then reloads LicenseManager so
                // the rebuilt list no longer shows it.
                FlowEntryPoints.RemoveDatFileFromDisk(SelectedLicenseInformation.DatFileName);
                FlowEntryPoints.RemoveLicenseFromDisk(SelectedLicenseInformation.Id, SelectedLicenseInformation.ActivationId);
                LicenseManager.Initialize(false);
                InitializeContent();
            }
        }

        /// <summary>
        /// Releases the designer components container together with the form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the layout and hooks the list and button events to the handlers above.
        /// </summary>
        private void InitializeComponent()
        {
            ComponentResourceManager resources = new ComponentResourceManager(typeof(LicenseActivationSelectionDialog));
            this.label1 = new System.Windows.Forms.Label();
            this.addButton = new System.Windows.Forms.Button();
            this.okButton = new System.Windows.Forms.Button();
            this.licenseInformationListView = new System.Windows.Forms.ListView();
            this.nameHeader = new System.Windows.Forms.ColumnHeader();
            this.emailHeader = new System.Windows.Forms.ColumnHeader();
            this.companyHeader = new System.Windows.Forms.ColumnHeader();
            this.licenseTypeHeader = new System.Windows.Forms.ColumnHeader();
            this.licenseHeader = new System.Windows.Forms.ColumnHeader();
            this.timeLeftHeader = new System.Windows.Forms.ColumnHeader();
            this.versionHeader = new System.Windows.Forms.ColumnHeader();
            this.updateHeader = new System.Windows.Forms.ColumnHeader();
            this.datContainerHeader = new System.Windows.Forms.ColumnHeader();
            this.softwareVersionHeader = new System.Windows.Forms.ColumnHeader();
            this.logo = new System.Windows.Forms.PictureBox();
            this.licenseUpdateButton = new System.Windows.Forms.Button();
            this.softwareVersionLabel = new System.Windows.Forms.Label();
            this.licenseRemoveButton = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.logo)).BeginInit();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(16, 11);
            this.label1.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(359, 16);
            this.label1.TabIndex = 1;
            this.label1.Text = "Bitte wählen sie eine Lizenz für den Strategie-Navigator aus:";
            // 
            // addButton
            // 
            this.addButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.addButton.Location = new System.Drawing.Point(1189, 453);
            this.addButton.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.addButton.Name = "addButton";
            this.addButton.Size = new System.Drawing.Size(159, 28);
            this.addButton.TabIndex = 2;
            this.addButton.Text = "Lizenz hinzufügen";
            this.addButton.UseVisualStyleBackColor = true;
            this.addButton.Click += new System.EventHandler(this.addButton_Click);
            // 
            // okButton
            // 
            this.okButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.okButton.Location = new System.Drawing.Point(1356, 453);
            this.okButton.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.okButton.Name = "okButton";
            this.okButton.Size = new System.Drawing.Size(151, 28);
            this.okButton.TabIndex = 4;
            this.okButton.Text = "Lizenz auswählen";
            this.okButton.UseVisualStyleBackColor = true;
            this.okButton.Click += new System.EventHandler(this.okButton_Click);
            // 
            // licenseInformationListView
            // 
            this.licenseInformationListView.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right))));
            this.licenseInformationListView.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.nameHeader,
            this.emailHeader,
            this.companyHeader,
            this.licenseTypeHeader,
            this.licenseHeader,
            this.timeLeftHeader,
            this.versionHeader,
            this.updateHeader,
            this.datContainerHeader,
            this.softwareVersionHeader});
            this.licenseInformationListView.FullRowSelect = true;
            this.licenseInformationListView.HideSelection = false;
            this.licenseInformationListView.Location = new System.Drawing.Point(20, 38);
            this.licenseInformationListView.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.licenseInformationListView.MultiSelect = false;
            this.licenseInformationListView.Name = "licenseInformationListView";
            this.licenseInformationListView.Size = new System.Drawing.Size(1485, 372);
            this.licenseInformationListView.TabIndex = 0;
            this.licenseInformationListView.UseCompatibleStateImageBehavior = false;
            this.licenseInformationListView.View = System.Windows.Forms.View.Details;
            this.licenseInformationListView.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.licenseInformationListView_ColumnClick);
            this.licenseInformationListView.ItemSelectionChanged += new System.Windows.Forms.ListViewItemSelectionChangedEventHandler(this.licenseInformationListView_ItemSelectionChanged);
            // 
            // nameHeader
            // 
            this.nameHeader.Text = "Name";
            this.nameHeader.Width = 112;
            // 
            // emailHeader
            // 
            this.emailHeader.Text = "E-Mail";
            this.emailHeader.Width = 113;
            // 
            // companyHeader
            // 
            this.companyHeader.Text = "Firma";
            this.companyHeader.Width = 144;
            // 
            // licenseTypeHeader
            // 
            this.licenseTypeHeader.Text = "Lizenztyp";
            this.licenseTypeHeader.Width = 151;
            // 
            // licenseHeader
            // 
            this.licenseHeader.Text = "Lizenzschlüssel";
            this.licenseHeader.Width = 184;
            // 
            // timeLeftHeader
            // 
            this.timeLeftHeader.Text = "Verbleibende Dauer";
            this.timeLeftHeader.Width = 200;
            // 
            // versionHeader
            // 
            this.versionHeader.Text = "Version";
            this.versionHeader.Width = 300;
            // 
            // updateHeader
            // 
            this.updateHeader.Text = "Aktualisierungen";
            this.updateHeader.Width = 120;
            // 
            // datContainerHeader
            // 
            this.datContainerHeader.Text = "DatContainer Name";
            this.datContainerHeader.Width = 120;
            // 
            // softwareVersionHeader
            // 
            this.softwareVersionHeader.Text = "Kompatibel";
            this.softwareVersionHeader.Width = 150;
            // 
            // logo
            // 
            this.logo.BackColor = System.Drawing.Color.Transparent;
            this.logo.Cursor = System.Windows.Forms.Cursors.Default;
            this.logo.ErrorImage = null;
            this.logo.Image = ((System.Drawing.Image)(resources.GetObject("logo.Image")));
            this.logo.Location = new System.Drawing.Point(16, 418);
            this.logo.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.logo.Name = "logo";
            this.logo.Size = new System.Drawing.Size(321, 53);
            this.logo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom;
            this.logo.TabIndex = 5;
            this.logo.TabStop = false;
            // 
            // licenseUpdateButton
            // 
            this.licenseUpdateButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.licenseUpdateButton.Location = new System.Drawing.Point(1019, 453);
            this.licenseUpdateButton.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.licenseUpdateButton.Name = "licenseUpdateButton";
            this.licenseUpdateButton.Size = new System.Drawing.Size(163, 28);
            this.licenseUpdateButton.TabIndex = 6;
            this.licenseUpdateButton.Text = "Lizenz aktualisieren";
            this.licenseUpdateButton.UseVisualStyleBackColor = true;
            this.licenseUpdateButton.Click += new System.EventHandler(this.licenseUpdateButton_Click);
            // 
            // softwareVersionLabel
            // 
            this.softwareVersionLabel.AutoSize = true;
            this.softwareVersionLabel.Location = new System.Drawing.Point(347, 454);
            this.softwareVersionLabel.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.softwareVersionLabel.Name = "softwareVersionLabel";
            this.softwareVersionLabel.Size = new System.Drawing.Size(126, 16);
            this.softwareVersionLabel.TabIndex = 7;
            this.softwareVersionLabel.Text = "Softwareversion: {0}";
            // 
            // licenseRemoveButton
            // 
            this.licenseRemoveButton.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.licenseRemoveButton.Location = new System.Drawing.Point(848, 453);
            this.licenseRemoveButton.Margin = new System.Windows.Forms.Padding(4);
            this.licenseRemoveButton.Name = "licenseRemoveButton";
            this.licenseRemoveButton.Size = new System.Drawing.Size(163, 28);
            this.licenseRemoveButton.TabIndex = 8;
            this.licenseRemoveButton.Text = "Lizenz entfernen";
            this.licenseRemoveButton.UseVisualStyleBackColor = true;
            this.licenseRemoveButton.Click += new System.EventHandler(this.licenseRemoveButton_Click);
            // 
            // LicenseActivationSelectionDialog
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.BackColor = System.Drawing.SystemColors.Control;
            this.ClientSize = new System.Drawing.Size(1523, 496);
            this.Controls.Add(this.licenseRemoveButton);
            this.Controls.Add(this.softwareVersionLabel);
            this.Controls.Add(this.licenseUpdateButton);
            this.Controls.Add(this.logo);
            this.Controls.Add(this.okButton);
            this.Controls.Add(this.addButton);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.licenseInformationListView);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Margin = new System.Windows.Forms.Padding(4, 4, 4, 4);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "LicenseActivationSelectionDialog";
            this.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Strategie-Navigator Lizenzverwaltung";
            ((System.ComponentModel.ISupportInitialize)(this.logo)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
