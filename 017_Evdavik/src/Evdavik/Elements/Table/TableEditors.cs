using System;
using System.Drawing;
using System.Windows.Forms;

namespace Evdavik.Elements.Table
{
	/// <summary>Cell editor for DateTime values: shows the short date, edits with a date picker.</summary>
	public class DateEditor : CellEditor
	{
		public DateEditor() : base(typeof(DateTime)) { }

		public override ITableEdit GetEditControl() => new DateEdit();

		public override void Paint(Graphics g, CellArgs a)
		{
			if (a.cell.Value is DateTime d)
				g.DrawString(d.ToShortDateString(), a.cell.Font, a.cell.foreground, a.PaddedRectangle, a.cell.StringFormat);
		}
	}

	/// <summary>In-place date picker of the grid.</summary>
	public class DateEdit : DateTimePicker, ITableEdit
	{
		public DateEdit() { Format = DateTimePickerFormat.Short; }
		public Point EditedCell { get; set; } = new Point(-1, -1);
		public char ActivatedByTyping { get; set; }
		public Control Control => this;
		public object CellValue
		{
			get => Value.Date;
			set => Value = value is DateTime d ? d : DateTime.Today;
		}
	}

	/// <summary>Drop-down list showing texts for keys: CellValue is the key of the chosen text (unselected when none).</summary>
	public class DropDownEdit : TextDropDownEdit
	{
		readonly object[] m_keys;
		readonly object m_unselected;

		public DropDownEdit(string[] values, object[] keys, object unselected) : base(values)
		{
			m_keys = keys;
			m_unselected = unselected;
			DropDownStyle = ComboBoxStyle.DropDownList;
		}

		public override object CellValue
		{
			get => SelectedIndex >= 0 && SelectedIndex < m_keys.Length ? m_keys[SelectedIndex] : m_unselected;
			set
			{
				oldValue = value;
				SelectedIndex = value == null ? -1 : Array.IndexOf(m_keys, value);
			}
		}
	}
}
