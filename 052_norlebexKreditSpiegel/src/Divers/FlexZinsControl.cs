/*
 * Edits a ZinsDefinition in place. Changes to the percent box, the reference list, the factor box
 * and the checkbox each call Store, which writes the field values into the held definition.
 * Setting Definition clears the held definition first, then fills the fields, and only then keeps
 * the new one. The change events that filling raises therefore write into nothing. Factor and
 * fixed-from-start are enabled and written only when a reference other than FIX is chosen.
 * OnCultureChanged sets the captions from the translator.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Services;
using Evdavik.TimeSeries;
using Evdavik.TimeSeries.Data;
using norlebex.Risikofaktor;

namespace norlebex.Divers
{
	/// <summary>
	/// Editor of an interest rate (ZinsDefinition): fixed rate or margin in percent, reference
	/// rate ("FIX" or an interest risk factor), factor and "fixed from start".
	/// </summary>
	public class FlexZinsControl : UserControl, ICultureChanged
	{
		private readonly Label m_label = new Label { AutoSize = true, Left = 0, Top = 4 };
		private readonly PercentBox m_zins = new PercentBox { Left = 110, Top = 0, Width = 60 };
		private readonly ComboBox m_ref = new ComboBox { Left = 175, Top = 0, Width = 110, DropDownStyle = ComboBoxStyle.DropDownList };
		private readonly DoubleBox m_factor = new DoubleBox { Left = 290, Top = 0, Width = 45 };
		private readonly CheckBox m_fix = new CheckBox { Left = 340, Top = 0, Width = 120, AutoSize = true };
		private ErrorProvider m_ep;
		private ZinsDefinition m_def;
		private string m_textstring = "VC.Zinssatz";

		public FlexZinsControl()
		{
			Controls.AddRange(new Control[] { m_label, m_zins, m_ref, m_factor, m_fix });
			Height = 24; Width = 470;
			m_ref.Items.Add(ZinsDefinition.FIX);
			m_ref.SelectedIndex = 0;
			// Choosing FIX disables factor and fixed-from-start, and Store then leaves the
			// definition's Factor and FixFromStart as they were.
			m_ref.SelectedIndexChanged += (s, e) => { bool var = !IsFixSelected; m_factor.Enabled = var; m_fix.Enabled = var; Store(); };
			m_zins.TextChanged += (s, e) => Store();
			m_factor.TextChanged += (s, e) => Store();
			m_fix.CheckedChanged += (s, e) => Store();
			m_factor.SetDoubleValue(1.0);
			OnCultureChanged();
		}

		/// <summary>Translation key of the caption.</summary>
		public string TextString { get => m_textstring; set { m_textstring = value; OnCultureChanged(); } }

		public override string Text { get => m_label.Text; set => m_label.Text = value; }

		public void SetErrorProvider(ErrorProvider ep) => m_ep = ep;

		private bool IsFixSelected => m_ref.SelectedItem as string == ZinsDefinition.FIX;

		/// <summary>The rate shown: the definition given, which the fields edit in place (a new one when none was given).</summary>
		public ZinsDefinition Definition
		{
			get
			{
				// Reading before any definition was set creates one and fills it from the current
				// field values.
				if (m_def == null) { m_def = new ZinsDefinition(); Store(); }
				return m_def;
			}
			set
			{
				var z = value ?? new ZinsDefinition();
				m_def = null; // filling the fields writes into no definition
				FillReferences(z.Varzins);
				m_zins.SetPercentValue(z.Festzins);
				m_ref.SelectedItem = z.IsFix ? ZinsDefinition.FIX : z.Varzins;
				m_factor.SetDoubleValue(z.Factor);
				m_fix.Checked = z.FixFromStart;
				m_def = z;
			}
		}

		private void Store()
		{
			if (m_def == null) return;
			// The box shows percent and the definition keeps a fraction, so 5 becomes 0.05. On a
			// parse failure Festzins keeps its old value and the box is marked with "?".
			bool ok = m_zins.GetDoubleValue(out double p);
			if (ok) m_def.Festzins = p / 100;
			m_ep?.SetError(m_zins, ok ? "" : "?");
			m_def.Varzins = m_ref.SelectedItem as string ?? ZinsDefinition.FIX;
			if (!IsFixSelected)
			{
				if (m_factor.GetDoubleValue(out double f)) m_def.Factor = f;
				m_def.FixFromStart = m_fix.Checked;
			}
		}

		private void FillReferences(string current)
		{
			m_ref.Items.Clear();
			m_ref.Items.Add(ZinsDefinition.FIX);
			// Interest references come from the open document's risk factor definitions, or from
			// the system definitions when no document is open.
			ITSDefinitions defs = NavBase.Program.CurrentDocumentInformation?.Document != null ? RFSetup.CurrentDefinitions : TSSetup.SysDefinitions;
			if (defs != null)
				foreach (var d in defs.interests()) m_ref.Items.Add(d.ID);
			// A reference not among the definitions is still added, so a stored rate keeps its
			// selection.
			if (!string.IsNullOrEmpty(current) && !m_ref.Items.Contains(current)) m_ref.Items.Add(current);
		}

		public void OnCultureChanged()
		{
			// Without a translator the caption and checkbox text stay unchanged.
			var tr = Central.Instance?.Translator();
			if (tr != null)
			{
				m_label.Text = tr[m_textstring];
				m_fix.Text = tr["VC.FixAbStart"];
			}
		}
	}
}
