using System;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Documents;

namespace norlebex.KreditSpiegel
{
	/// <summary>
	/// Options page "Kreditspiegel-ABS": the key figure the ABS credits are judged by and the way
	/// the overdraft use is spread over the overdraft credits; written to the document's
	/// DispoParameter on OK/Apply.
	/// </summary>
	public class KreditPage : UserControl
	{
		private readonly DispoParameter m_dp;
		private readonly ComboBox m_kennzahl = new ComboBox { Left = 160, Top = 8, Width = 220, DropDownStyle = ComboBoxStyle.DropDownList };
		private readonly ComboBox m_methode = new ComboBox { Left = 160, Top = 38, Width = 220, DropDownStyle = ComboBoxStyle.DropDownList };

		public KreditPage(IFormOptions form, DispoParameter dp)
		{
			m_dp = dp;
			Controls.Add(new Label { Text = "Kennzahl für ABS", Left = 8, Top = 11, AutoSize = true });
			Controls.Add(new Label { Text = "Verteilung Kontokorrent", Left = 8, Top = 41, AutoSize = true });
			Controls.Add(m_kennzahl);
			Controls.Add(m_methode);
			var kz = KSSetup.Dispokennzahlen()?.Kennzahlen ?? new DispoKennzahl[0];
			m_kennzahl.Items.AddRange(kz);
			m_kennzahl.SelectedItem = kz.FirstOrDefault(k => dp != null && string.Equals(k.member, dp.abskennzahl, StringComparison.OrdinalIgnoreCase));
			m_methode.Items.AddRange(Enum.GetNames(typeof(DispoMethod)));
			m_methode.SelectedItem = (dp?.DispoMethod ?? DispoMethod.Zins).ToString();
			if (form != null) form.ApplyClicked += bOK => { if (bOK) Apply(); };
		}

		public void Apply()
		{
			if (m_dp == null) return;
			if (m_kennzahl.SelectedItem is DispoKennzahl k) m_dp.abskennzahl = k.member;
			if (m_methode.SelectedItem is string m) m_dp.DispoMethod = (DispoMethod)Enum.Parse(typeof(DispoMethod), m);
		}
	}
}
