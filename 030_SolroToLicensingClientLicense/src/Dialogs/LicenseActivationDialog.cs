/*
 * Dialog that collects four trimmed fields, sends them to FlowEntryPoints.ActivateLicense and
 * checks the answer before anything is stored. A thrown exception, a missing licence, a non-OK
 * status or an invalid converted licence each shows a message and leaves the dialog open for
 * another try. Only after every check passes is the licence saved, ActivationResponse set,
 * DialogResult taken from the status, and the dialog closed.
 */
using System;
using System.Windows.Forms;
using SolroTo.Licensing.Client.Contracts;
using SolroTo.Licensing.Client.Contracts.Data;
using SolroTo.Licensing.Client.License.Extensions;
using SolroTo.Licensing.Client.License.FormData;

namespace SolroTo.Licensing.Client.License.Dialogs
{
    /// <summary>
    /// Asks for name, company, e-mail and licence key, activates the key at the licence server and
    /// stores the activated licence. Closes with OK only when the server answered Successful and the
    /// returned licence passes the checks; ActivationResponse then holds the server's answer.
    /// </summary>
    public class LicenseActivationDialog : Form
    {
        private TextBox nameTextBox;
        private TextBox companyTextBox;
        private TextBox emailTextBox;
        private TextBox licenseKeyTextBox;
        private Button activateButton;
        private Button cancelButton;

        /// <summary>
        /// Stays null unless activation passed every check; the dialog sets it just before closing.
        /// </summary>
        public ActivationResponse ActivationResponse { get; private set; }

        public LicenseActivationDialog()
        {
            InitializeComponent();
        }

        private void activateButton_Click(object sender, EventArgs e)
        {
            var formData = new LicenseActivateFormData
            {
                Name = nameTextBox.Text.Trim(),
                CompanyName = companyTextBox.Text.Trim(),
                EmailAddress = emailTextBox.Text.Trim(),
                LicenseKey = licenseKeyTextBox.Text.Trim()
            };

            ActivationResponse response;
            try
            {
                // Any exception from the call is reported as a connection problem, without its
                // details.
                response = FlowEntryPoints.ActivateLicense(formData);
            }
            catch (Exception)
            {
                MessageBox.Show("Fehler beim Aktivieren der Lizenz. Es besteht keine Internetverbindung oder der Lizenzserver ist nicht online", "Aktivierungsfehler", MessageBoxButtons.OK);
                return;
            }

            // A null response is reported with the message for ActivationStatus.Error, which is
            // the generic text.
            if (response?.ActivatedLicense == null || response.Status.ToDialogResult() != DialogResult.OK)
            {
                MessageBox.Show(GetStatusMessage(response?.Status ?? ActivationStatus.Error), "Aktivierungsfehler", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // As in the selection dialog's update: the licence is stored only when it passes the checks.
            var license = FlowEntryPoints.ConvertToLicenseInformationViewModel(response.ActivatedLicense);
            if (!license.IsValid)
            {
                // A version mismatch gets its own notice instead of the invalid-licence message.
                if (license.HasProgramVersionInconsistency)
                    LicenseManager.ShowProgramVersionOutOfDate();
                else
                    MessageBox.Show("Die vom Lizenzserver erhaltene Lizenz ist ungültig.", "Aktivierungsfehler", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                return;
            }

            // Saving happens only after the checks above, so DialogResult here is always OK.
            FlowEntryPoints.SaveLicense(response.ActivatedLicense);
            ActivationResponse = response;
            DialogResult = response.Status.ToDialogResult();
            Close();
        }

        /// <summary>
        /// The four known failure states get their own text, and every other status gets the
        /// generic one.
        /// </summary>
        private static string GetStatusMessage(ActivationStatus status)
        {
            switch (status)
            {
                case ActivationStatus.InvalidLicense: return "Der Lizenzschlüssel ist ungültig.";
                case ActivationStatus.LockedLicense: return "Die Lizenz ist gesperrt.";
                case ActivationStatus.ActivationCountZero: return "Für diese Lizenz sind keine Aktivierungen mehr frei.";
                case ActivationStatus.InvalidTimeRange: return "Die Lizenz ist zurzeit nicht gültig.";
                default: return "Die Lizenz konnte nicht aktiviert werden.";
            }
        }

        /// <summary>
        /// Rows lie 32 px apart, and each label sits 3 px lower than its box: row 2 puts the label
        /// at y 83 and the box at y 80. TabIndex is the row number, so tabbing follows the rows.
        /// </summary>
        private TextBox AddField(string caption, int row)
        {
            Controls.Add(new Label { Text = caption, AutoSize = true, Location = new System.Drawing.Point(16, 19 + row * 32) });
            var textBox = new TextBox { Location = new System.Drawing.Point(150, 16 + row * 32), Size = new System.Drawing.Size(300, 22), TabIndex = row };
            Controls.Add(textBox);
            return textBox;
        }

        /// <summary>
        /// The buttons follow the fields with TabIndex 4 and 5. Enter runs activation through
        /// AcceptButton, and Cancel closes through its DialogResult without activating.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            this.nameTextBox = AddField("Name:", 0);
            this.companyTextBox = AddField("Firma:", 1);
            this.emailTextBox = AddField("E-Mail:", 2);
            this.licenseKeyTextBox = AddField("Lizenzschlüssel:", 3);
            this.activateButton = new Button { Text = "Lizenz aktivieren", Location = new System.Drawing.Point(190, 150), Size = new System.Drawing.Size(140, 28), TabIndex = 4 };
            this.activateButton.Click += new System.EventHandler(this.activateButton_Click);
            this.cancelButton = new Button { Text = "Abbrechen", DialogResult = DialogResult.Cancel, Location = new System.Drawing.Point(340, 150), Size = new System.Drawing.Size(110, 28), TabIndex = 5 };
            this.Controls.Add(this.activateButton);
            this.Controls.Add(this.cancelButton);
            this.AcceptButton = this.activateButton;
            this.CancelButton = this.cancelButton;
            this.ClientSize = new System.Drawing.Size(470, 194);
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "LicenseActivationDialog";
            this.StartPosition = FormStartPosition.CenterScreen;
            this.Text = "Strategie-Navigator Lizenzaktivierung";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
