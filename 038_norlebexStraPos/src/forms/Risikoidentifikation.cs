/*
 * A user control for one risk entry, with text fields, a date, two sliders running from 0 to 6 and
 * a rating list. The control recolors its labels from BaseColors and rewrites their texts through
 * the translator whenever the culture changes. SetMitarbeiter fills the owner list from a
 * Mitarbeiter and keeps it in step through its AddName event. ToForm takes a StrategieDimension,
 * and title edits are written straight into that object, so ToForm must run before the title
 * changes.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Evdavik.BaseCtrl;
using Evdavik.Basics;
using teldarel.common;
using Evdavik;
using Evdavik.Controls;
using Evdavik.Services;
using System.Drawing;

namespace norlebex.StraPos.forms {
	public partial class Risikoidentifikation : BaseControl, ICultureChanged {
		string[] tabitems;
		int cursel;
		StrategieDimension str;
		Mitarbeiter mitarbeiter;
		ColoredTabControl CTab;

		public string identifier { get; private set; }

		public Risikoidentifikation() {
			InitializeComponent();
			ResourceCulture.Handle(this);
		}

		public Risikoidentifikation(string[] tabitems, int cursel) {
			this.tabitems = tabitems;
			this.cursel = cursel;
			InitializeComponent();
			ResourceCulture.Handle(this);

			// These lines replace the fixed designer colors with the shared BaseColors theme. Only
			// the tab-item constructor applies them.
			Kategorie.BackColor = BaseColors.LighterBackground;
			Soll.BackColor = BaseColors.LighterBackground;
			Ist.BackColor = BaseColors.LighterBackground;
			Label1.BackColor = BaseColors.Background;
			Label2.BackColor = BaseColors.Background;
			Label3.BackColor = BaseColors.Background;
			Label4.BackColor = BaseColors.Background;
			Label5.BackColor = BaseColors.Background;
			Label6.BackColor = BaseColors.Background;
			Label7.BackColor = BaseColors.Background;
			Label8.BackColor = BaseColors.Background;
			Label9.BackColor = BaseColors.Background;

			Label1.ForeColor = BaseColors.Foreground;
			Label2.ForeColor = BaseColors.Foreground;
			Label3.ForeColor = BaseColors.Foreground;
			Label4.ForeColor = BaseColors.Foreground;
			Label5.ForeColor = BaseColors.Foreground;
			Label6.ForeColor = BaseColors.Foreground;
			Label7.ForeColor = BaseColors.Foreground;
			Label8.ForeColor = BaseColors.Foreground;
			Label9.ForeColor = BaseColors.Foreground;

            Evdavik.BaseCtrl.BaseControl.DisableDemo(this);
			if (CTab != null) {
				CTab.Enabled = true;
			}
		}

		/// <summary>
		/// If no Mitarbeiter has been set, the null-conditional call makes leaving the field do
		/// nothing.
		/// </summary>
		void Name_Leave(object sender, EventArgs e) {
			mitarbeiter?.add(((Control) sender).Text);
		}

		void OnAddName(string name) {
			Owner.Items.Add(name);
		}
		#region ICultureChanged Members

		public void OnCultureChanged() {
			ILocalizeString translator = _CentralServices.Translator(Central.Instance);
			Label1.Text = translator["SPos.Strategiefeld"];
			Label2.Text = translator["SPos.Bezeichnung"];
			Label4.Text = translator["SPos.Verantwortlicher"];
			Label6.Text = translator["SPos.Erfassungsdatum"];
			Label9.Text = translator["SPos.Wechselwirkungen"];
			Label8.Text = translator["SPos.Ist"];
			Label7.Text = translator["SPos.Soll"];
			Label5.Text = translator["SPos.Bedeutung"];
			// The items are replaced by index, so this needs the three entries that the designer
			// adds, kept in the order 0 to 2.
			Bedeutung.Items[0] = translator["SPos.Bedeutung1"];
			Bedeutung.Items[1] = translator["SPos.Bedeutung2"];
			Bedeutung.Items[2] = translator["SPos.Bedeutung3"];
			Label3.Text = translator["SPos.Zielsetzung"];
		}
		#endregion

		protected override void OnLoad(EventArgs e) {
			base.OnLoad(e);
			// The tab strip is built only when the control was made with tab items; the
			// parameterless constructor leaves tabitems null.
			if (tabitems != null) {
				CTab = new ColoredTabControl(tabitems, cursel) {
					Anchor = AnchorStyles.Top | AnchorStyles.Left,
					Location = new Point(16, 4),
					Name = "CTab",
					TabIndex = 0,
				};
				Controls.Add(CTab);
			}
		}

		/// <summary>
		/// m must not be null, because its NameList is read right away.
		/// </summary>
		public void SetMitarbeiter(Mitarbeiter m) {
			mitarbeiter = m;
			Owner.Items.Clear();
			Owner.Items.AddRange(mitarbeiter.NameList);
			mitarbeiter.AddName += OnAddName;
		}

		public void ToForm(StrategieDimension str) {
			// The reference is kept, not copied, so Titel_TextChanged changes this same object.
			identifier = str.nr;
			this.str = str;
		}

		private void Titel_TextChanged(object sender, EventArgs e) {
			str.titel = Titel.Text;
		}
	}
}
