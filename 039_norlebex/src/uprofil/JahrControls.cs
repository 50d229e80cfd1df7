/*
 * Two small WinForms user controls for annual statements. JahrStichtagControl shows a statement's
 * fiscal year and balance-sheet date in two labels, refreshed each time the Jahresabschluss
 * property is set. JahrCompareControl holds two date pickers and raises Changed whenever either
 * value changes. Its Document is only stored by SetDocument.
 */
using System;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Documents;

namespace norlebex.uprofil
{
	/// <summary>
	/// Shows the fiscal year and the balance-sheet date (Stichtag) of one annual statement.
	/// </summary>
	public class JahrStichtagControl : UserControl
	{
		readonly Label m_jahr = new Label { AutoSize = true, Dock = DockStyle.Top };
		readonly Label m_stichtag = new Label { AutoSize = true, Dock = DockStyle.Top };
		teldarel.data.Jahresabschluss m_ja;

		public JahrStichtagControl()
		{
			// With Dock Top, the control added last takes the top, so the year label appears above
			// the date label.
			Controls.Add(m_stichtag);
			Controls.Add(m_jahr);
			AutoSize = true;
		}

		public teldarel.data.Jahresabschluss Jahresabschluss
		{
			get { return m_ja; }
			set
			{
				m_ja = value;
				// Setting null clears both labels rather than keeping the previous statement's
				// text.
				m_jahr.Text = value == null ? string.Empty : value.jahrgang.ToString();
				m_stichtag.Text = value == null ? string.Empty : value.Stichtag.ToShortDateString();
			}
		}
	}

	/// <summary>
	/// Picks the two years to compare; Changed fires when either date is changed.
	/// </summary>
	public class JahrCompareControl : UserControl
	{
		readonly DateTimePicker m_jahr1 = new DateTimePicker { Format = DateTimePickerFormat.Short, Dock = DockStyle.Top };
		readonly DateTimePicker m_jahr2 = new DateTimePicker { Format = DateTimePickerFormat.Short, Dock = DockStyle.Top };

		public event EventHandler Changed;

		public JahrCompareControl()
		{
			// Added in reverse for the same docking reason, so the first picker is shown on top.
			Controls.Add(m_jahr2);
			Controls.Add(m_jahr1);
			AutoSize = true;
			// Changed passes no detail, so handlers read Jahr1 and Jahr2; setting those properties
			// to a different value raises it too.
			m_jahr1.ValueChanged += (s, e) => Changed?.Invoke(this, EventArgs.Empty);
			m_jahr2.ValueChanged += (s, e) => Changed?.Invoke(this, EventArgs.Empty);
		}

		public IDocument Document { get; private set; }
		public DateTime Jahr1 { get { return m_jahr1.Value; } set { m_jahr1.Value = value; } }
		public DateTime Jahr2 { get { return m_jahr2.Value; } set { m_jahr2.Value = value; } }

		public void SetDocument(IDocument doc)
		{
			Document = doc;
		}
	}
}
