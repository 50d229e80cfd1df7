/*
 * Shows the three rates of an IZData in percent boxes, one per row. Setting Data fills the boxes
 * and clears the error marks; a validated value in any box writes all three boxes back into the
 * current data object, skipping each box whose text is no number.
 */
using System.Windows.Forms;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Formatting;
using Evdavik.Services;

namespace norlebex.IZ
{
	/// <summary>Edits the rates of IZData (in percent); each validated entry is written into the data object, one that is no number is marked as the statement pages do.</summary>
	public class FormInternerZins : BaseControl
	{
		readonly PercentBox m_diskont = new PercentBox(), m_haben = new PercentBox(), m_soll = new PercentBox();
		readonly ErrorProvider m_fehler = new ErrorProvider();
		IZData m_data;

		public INumberConvertible<double> Currency { get; set; }

		public FormInternerZins()
		{
			// Rows start at 10 and step by 28, so the boxes sit at 10, 38 and 66, each label 3
			// pixels lower.
			int y = 10;
			foreach (var (box, text) in new[] { (m_diskont, "Diskontierungszins (%)"), (m_haben, "Habenzins (%)"), (m_soll, "Sollzins (%)") })
			{
				Controls.Add(new Label { Text = text, Left = 10, Top = y + 3, Width = 160 });
				box.Left = 180; box.Top = y; box.Width = 80;
				box.ValueValidated += v => FromBoxes();
				// An empty error text clears the mark, so a corrected entry loses it on the next
				// validation.
				box.Validating += (s, e) => m_fehler.SetError(box, box.GetDoubleValue(out _) ? "" : Central.Instance.Translator()["Validate.Number"] + " " + box.Text);
				Controls.Add(box);
				y += 28;
			}
		}

		public IZData Data
		{
			get { return m_data; }
			set
			{
				m_data = value;
				m_fehler.Clear();
				if (value == null) return;
				m_diskont.SetPercentValue(value.Diskontzins);
				m_haben.SetPercentValue(value.Habenzins);
				m_soll.SetPercentValue(value.Sollzins);
			}
		}

		void FromBoxes()
		{
			// Without a data object, edits stay in the boxes only.
			if (m_data == null) return;
			// Each rate is written on its own, so one unreadable box keeps its old value without
			// blocking the others.
			if (m_diskont.GetPercentValue(out double d)) m_data.Diskontzins = d;
			if (m_haben.GetPercentValue(out double h)) m_data.Habenzins = h;
			if (m_soll.GetPercentValue(out double s)) m_data.Sollzins = s;
		}
	}
}
