using System.Windows.Forms;
using Evdavik.BaseCtrl;

namespace norlebex.KreditSpiegel
{
	/// <summary>Editor of a recovery: a rate in percent, or (ticked "abs.") an absolute amount.</summary>
	public class RecoveryControl : UserControl
	{
		private readonly Label m_label = new Label { AutoSize = true, Left = 0, Top = 0 };
		private readonly DoubleBox m_value = new DoubleBox { Left = 0, Top = 16, Width = 80 };
		private readonly CheckBox m_absolute = new CheckBox { Left = 85, Top = 16, Width = 55, Text = "abs." };

		public RecoveryControl()
		{
			Controls.AddRange(new Control[] { m_label, m_value, m_absolute });
		}

		public string Label { get => m_label.Text; set => m_label.Text = value; }

		/// <summary>The recovery shown; reading builds a new one from the fields.</summary>
		public Recovery Recovery
		{
			get
			{
				var r = new Recovery { IsAbsolute = m_absolute.Checked };
				m_value.GetDoubleValue(out double v);
				if (r.IsAbsolute) r.Absolute = v; else r.Rate = v / 100;
				return r;
			}
			set
			{
				var r = value ?? new Recovery();
				m_absolute.Checked = r.IsAbsolute;
				m_value.SetDoubleValue(r.IsAbsolute ? r.Absolute : r.Rate * 100);
			}
		}
	}
}
