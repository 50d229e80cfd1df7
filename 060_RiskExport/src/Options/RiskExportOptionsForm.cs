/*
 * A WinForms options page that chooses which SollIst comparison summaries and which risk
 * categories go into the risk export, plus two export flags. On load it fills two checked list
 * boxes and two checkboxes from the current settings, or from defaults when no settings instance
 * exists. An item is checked when it is absent from the stored exclusion list. When the host
 * raises ApplyClicked, the unchecked items are read back and written to the settings instance as
 * exclusion lists, together with the checkbox states. Captions are reloaded from the translator
 * whenever the culture changes.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using norlebex.Risiken.Options;
using Evdavik;
using Evdavik.Documents;
using teldarel.data;

namespace RiskExport.Options
{
    public class RiskExportOptionsForm : System.Windows.Forms.UserControl, ICultureChanged
    {
        public RiskExportOptionsForm(IFormOptions form)
        {
            // The designer controls must exist before the apply handler or culture handling can
            // touch them.
            this.InitializeComponent();

            form.ApplyClicked += OnApply;

            Evdavik.Basics.ResourceCulture.Handle(this);
        }

        /// <summary>
        /// The view models themselves are stored as items, so GetItems can cast them back.
        /// DisplayMember makes each row show its Label. Clearing first keeps a repeated load from
        /// duplicating rows.
        /// </summary>
        private static void AddToListbox<T>(System.Windows.Forms.CheckedListBox listbox, IEnumerable<ItemViewModel<T>> values)
        {
            listbox.DisplayMember = "Label";

            listbox.Items.Clear();

            foreach (var v in values)
            {
                listbox.Items.Add(v, v.IsSelected);
            }
        }

        /// <summary>
        /// The index from Select is used as the check-state position. This matches only while every
        /// item is an ItemViewModel&lt;T&gt;, which AddToListbox ensures. The result is lazy, so
        /// check states are read when it is enumerated.
        /// </summary>
        private static IEnumerable<ItemViewModel<T>> GetItems<T>(System.Windows.Forms.CheckedListBox listBox)
        {
            return listBox.Items.OfType<ItemViewModel<T>>().Select((e, i) => new ItemViewModel<T>
            {
                Label = e.Label,
                IsSelected = listBox.GetItemChecked(i),
                Value = e.Value
            });
        }

        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);

            // Skips settings and catalog access in the designer, where those services are not
            // available.
            if (!DesignMode)
            {
                this.InitializeSollIstSummaryListBox();
                this.InitializeRisikoKategorienListBox();
                this.InitializeAdditionalDescriptionCheckbox();
                this.InitializeSkipEmptyRisksCheckbox();
            }
        }

        private void InitializeAdditionalDescriptionCheckbox()
        {
            // InstanceOrDefault lets the page show values even when no settings instance exists
            // yet.
            var settings = RiskExportSettings.InstanceOrDefault();
            this.cbExportAdditionalDescription.Checked = settings.ExportRiskAdditionalDescription;
        }

        private void InitializeSkipEmptyRisksCheckbox()
        {
            var settings = RiskExportSettings.InstanceOrDefault();
            this.cbSkipEmptyRisks.Checked = settings.SkipEmptyRisks;
        }

        private void OnApply(bool clickedOk)
        {
            // Without a settings instance nothing is written, so defaults shown on load are never
            // persisted here.
            if (RiskExportSettings.Instance is null)
                return;

            // Example: if only the second of three comparison values is unchecked, the stored
            // array holds just that value's ToString name.
            var excludedSollIstVergleiche = this.GetExcludedSollIstVergleiche();
            RiskExportSettings.Instance.NotExportedVergleiche = excludedSollIstVergleiche;

            var excludedRisikokategorien = this.GetExcludedRisikokategorien();
            RiskExportSettings.Instance.NotExportedRisikoKategorien = excludedRisikokategorien;

            RiskExportSettings.Instance.ExportRiskAdditionalDescription = this.cbExportAdditionalDescription.Checked;
            RiskExportSettings.Instance.SkipEmptyRisks = this.cbSkipEmptyRisks.Checked;
        }

        void ICultureChanged.OnCultureChanged()
        {
            // Each caption is looked up by a fixed translator key.
            var translator = Evdavik.Services._CentralServices.Translator(Central.Instance);

            this.Text = translator["Einstellungen.Risikobericht.Reiter"];

            this.lblRisikoKategorien.Text = translator["Einstellungen.Risikobericht.Risikokategorien"];
            this.lblSollIstVergleichExport.Text = translator["Einstellungen.Risikobericht.ZusammenfassungSollIstVergleich"];
            this.cbExportAdditionalDescription.Text = translator["Einstellungen.Risikobericht.IndividuelleBeschreibungExportieren"];
            this.cbSkipEmptyRisks.Text = translator["Einstellungen.Risikobericht.LeereRisikenNichtExportieren"];
        }

        private void InitializeSollIstSummaryListBox()
        {
            var settings = RiskExportSettings.InstanceOrDefault();
            // Every enum value gets a row, so a value added to the enum appears checked by
            // default.
            var excluded = new HashSet<VersicherungSollIstVergleich>(settings.ExcludedComparisons());
            var allVergleiche = Enum.GetValues(typeof(VersicherungSollIstVergleich))
                .OfType<VersicherungSollIstVergleich>()
                .Select(v => new ItemViewModel<VersicherungSollIstVergleich>
                {
                    Label = v.ExportDisplayText(),
                    IsSelected = !excluded.Contains(v),
                    Value = v
                })
                .ToArray();

            AddToListbox(this.lbSollIstSummary, allVergleiche);
        }

        private void InitializeRisikoKategorienListBox()
        {
            var settings = RiskExportSettings.InstanceOrDefault();
            // Categories are matched to the exclusion list by sign. Only catalog entries become
            // rows, so an excluded sign that is missing from the catalog is dropped on the next
            // apply.
            var excluded = new HashSet<string>(settings.NotExportedRisikoKategorien);
            var allRisikokategorien = Evdavik.Services._RIServicesExtension.RisikoKategorien(Evdavik.Services._CentralServices.Catalog(Central.Instance)).katalog
                .Select(rk => new ItemViewModel<Risikokategorie>
                {
                    Label = rk.bezeichnung,
                    IsSelected = !excluded.Contains(rk.sign),
                    Value = rk
                })
                .ToArray();

            AddToListbox(this.lbRisikoKategorien, allRisikokategorien);
        }

        private string[] GetExcludedSollIstVergleiche()
        {
            // Enum values are stored by their ToString names.
            return GetItems<VersicherungSollIstVergleich>(this.lbSollIstSummary)
                        .Where(v => !v.IsSelected)
                        .Select(i => i.Value.ToString())
                        .ToArray();
        }

        private string[] GetExcludedRisikokategorien()
        {
            // Categories are stored by sign rather than by label, so a label change keeps the
            // exclusion intact.
            return GetItems<Risikokategorie>(this.lbRisikoKategorien)
                        .Where(v => !v.IsSelected)
                        .Select(i => i.Value.sign)
                        .ToArray();
        }

        protected override void Dispose(bool disposing)
        {
            // Only managed designer components are released, and only on an explicit dispose.
            if (disposing && (this.components != null))
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Erforderliche Methode für die Designerunterstützung. 
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.lbSollIstSummary = new System.Windows.Forms.CheckedListBox();
            this.lblSollIstVergleichExport = new System.Windows.Forms.Label();
            this.lblRisikoKategorien = new System.Windows.Forms.Label();
            this.lbRisikoKategorien = new System.Windows.Forms.CheckedListBox();
            this.cbExportAdditionalDescription = new System.Windows.Forms.CheckBox();
            this.cbSkipEmptyRisks = new System.Windows.Forms.CheckBox();
            this.SuspendLayout();
            // 
            // lbSollIstSummary
            // 
            this.lbSollIstSummary.CheckOnClick = true;
            this.lbSollIstSummary.FormattingEnabled = true;
            this.lbSollIstSummary.Location = new System.Drawing.Point(6, 30);
            this.lbSollIstSummary.Name = "lbSollIstSummary";
            this.lbSollIstSummary.Size = new System.Drawing.Size(311, 139);
            this.lbSollIstSummary.TabIndex = 0;
            // 
            // lblSollIstVergleichExport
            // 
            this.lblSollIstVergleichExport.AutoSize = true;
            this.lblSollIstVergleichExport.Location = new System.Drawing.Point(3, 9);
            this.lblSollIstVergleichExport.Name = "lblSollIstVergleichExport";
            this.lblSollIstVergleichExport.Size = new System.Drawing.Size(177, 13);
            this.lblSollIstVergleichExport.TabIndex = 1;
            this.lblSollIstVergleichExport.Text = "Zusammenfassung Soll-Ist-Vergleich";
            // 
            // lblRisikoKategorien
            // 
            this.lblRisikoKategorien.AutoSize = true;
            this.lblRisikoKategorien.Location = new System.Drawing.Point(3, 180);
            this.lblRisikoKategorien.Name = "lblRisikoKategorien";
            this.lblRisikoKategorien.Size = new System.Drawing.Size(86, 13);
            this.lblRisikoKategorien.TabIndex = 3;
            this.lblRisikoKategorien.Text = "Risikokategorien";
            // 
            // lbRisikoKategorien
            // 
            this.lbRisikoKategorien.CheckOnClick = true;
            this.lbRisikoKategorien.FormattingEnabled = true;
            this.lbRisikoKategorien.Location = new System.Drawing.Point(6, 201);
            this.lbRisikoKategorien.Name = "lbRisikoKategorien";
            this.lbRisikoKategorien.Size = new System.Drawing.Size(311, 139);
            this.lbRisikoKategorien.TabIndex = 2;
            // 
            // cbExportAdditionalDescription
            // 
            this.cbExportAdditionalDescription.AutoSize = true;
            this.cbExportAdditionalDescription.Location = new System.Drawing.Point(6, 347);
            this.cbExportAdditionalDescription.Name = "cbExportAdditionalDescription";
            this.cbExportAdditionalDescription.Size = new System.Drawing.Size(202, 17);
            this.cbExportAdditionalDescription.TabIndex = 4;
            this.cbExportAdditionalDescription.Text = "Individuelle Beschreibung exportieren";
            this.cbExportAdditionalDescription.UseVisualStyleBackColor = true;
            // 
            // cbSkipEmptyRisks
            // 
            this.cbSkipEmptyRisks.AutoSize = true;
            this.cbSkipEmptyRisks.Location = new System.Drawing.Point(6, 370);
            this.cbSkipEmptyRisks.Name = "cbSkipEmptyRisks";
            this.cbSkipEmptyRisks.Size = new System.Drawing.Size(172, 17);
            this.cbSkipEmptyRisks.TabIndex = 5;
            this.cbSkipEmptyRisks.Text = "Leere Risiken nicht exportieren";
            this.cbSkipEmptyRisks.UseVisualStyleBackColor = true;
            // 
            // RiskExportOptionsForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.cbSkipEmptyRisks);
            this.Controls.Add(this.cbExportAdditionalDescription);
            this.Controls.Add(this.lblRisikoKategorien);
            this.Controls.Add(this.lbRisikoKategorien);
            this.Controls.Add(this.lblSollIstVergleichExport);
            this.Controls.Add(this.lbSollIstSummary);
            this.Name = "RiskExportOptionsForm";
            this.Size = new System.Drawing.Size(320, 396);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
        /// <summary>
        /// Both list boxes hold ItemViewModel items added by AddToListbox, which GetItems relies on
        /// when reading them back.
        /// </summary>
        private System.Windows.Forms.CheckedListBox lbSollIstSummary;
        private System.Windows.Forms.Label lblSollIstVergleichExport;
        private System.Windows.Forms.Label lblRisikoKategorien;
        private System.Windows.Forms.CheckedListBox lbRisikoKategorien;
        private System.Windows.Forms.CheckBox cbExportAdditionalDescription;
        private System.Windows.Forms.CheckBox cbSkipEmptyRisks;
    }
}
