using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;

namespace Evdavik.Distribution
{
	/// <summary>
	/// holds either a Cabinet or a double value, together with the row it belongs to.
	/// </summary>
	public class CabinetOrDouble
	{
		/// <summary>
		/// Exactly one of the two values is meaningful: DoubleValue is NaN whenever CabinetValue is
		/// set.
		/// </summary>
		private double m_DoubleValue;
		/// <summary>
		/// the Cabinet value, null if a double value is held
		/// </summary>
		public Cabinet CabinetValue;

		/// <summary>
		/// the row index of the edited cell
		/// </summary>
		public int RowIndex { get; private set; }

		/// <summary>
		/// the double value, NaN if a Cabinet is held
		/// </summary>
		public double DoubleValue
		{
			get { return m_DoubleValue; }
			set { m_DoubleValue = value; }
		}

		/// <summary>
		/// constructs a double value
		/// </summary>
		/// <param name="value"></param>
		public CabinetOrDouble(double value)
		{
			DoubleValue = value;
			CabinetValue = null;
		}

		/// <summary>
		/// constructs a Cabinet value
		/// </summary>
		/// <param name="value"></param>
		public CabinetOrDouble(Cabinet value)
		{
			// NaN marks the cabinet case; callers should test CabinetValue for null rather than
			// compare with NaN.
			DoubleValue = double.NaN;
			CabinetValue = value;
		}

		/// <summary>
		/// constructs the value from a cell value, which must be a Cabinet or a double
		/// </summary>
		/// <param name="value"></param>
		/// <param name="rowindex"></param>
		public CabinetOrDouble(object value, int rowindex)
		{
			// Only this constructor sets RowIndex; the other two leave it at zero.
			RowIndex = rowindex;
			// A null cell value matches neither branch and throws, so cells must hold a Cabinet or
			// a double before editing starts.
			if (value is Cabinet)
			{
				CabinetValue = value as Cabinet;
				DoubleValue = double.NaN;
			}
			else if (value is double)
			{
				CabinetValue = null;
				DoubleValue = (double)value;
			}
			else
				throw new ArgumentException("not cabinet or double");
		}
	}

	/// <summary>
	/// A custom DataGridViewCell. 
	/// 
	/// We also need a custom DataGridViewColumn type as well, since the Designer checks that a column's cell
	/// template agrees with the column's class.
	/// </summary>
	public class CabinetCell: DataGridViewTextBoxCell
	{
		#region MemberVariables
		private teldarel.common.NumberFormatCluster m_nfc;
		private bool m_DropImmediatly;
		protected bool m_pressed = false;
		#endregion
		#region properties
		/// <summary>
		/// the NumberFormatCluster
		/// </summary>
		public teldarel.common.NumberFormatCluster NFC
		{
			get { return m_nfc; }
			set { m_nfc = value; }
		}
		#endregion

		#region constructors
		/// <summary>
		/// calls the base constructor
		/// </summary>
		public CabinetCell()
			: base()
		{
		}

		/// <summary>
		/// Prepare a copy of the cell, including the cell style.
		/// </summary>
		/// <returns>a new copy</returns>
		public override object Clone()
		{
			// The base clone does not copy the format cluster, so it is set explicitly; without it
			// cloned template cells would format with the base method.
			object cell = base.Clone();
			(cell as CabinetCell).NFC = m_nfc;
			return cell;
		}
		#endregion

		#region overriden functions
		/// <summary>
		/// Formats the value for display as currency according to the following capabilities:
		/// 1) if an NFC is given and the currency exists -- use it
		/// 2) else -- use the base method.  May throw an exception.
		/// </summary>
		/// <param name="value">see base</param>
		/// <param name="rowIndex">see base</param>
		/// <param name="cellStyle">see base</param>
		/// <param name="valueTypeConverter">see base</param>
		/// <param name="formattedValueTypeConverter">see base</param>
		/// <param name="context">see base</param>
		protected override object GetFormattedValue(object value, int rowIndex, ref DataGridViewCellStyle cellStyle, TypeConverter valueTypeConverter, TypeConverter formattedValueTypeConverter, DataGridViewDataErrorContexts context)
		{
			if (m_nfc != null)
			{
				// The currency entry is looked up by the fixed key "currency"; if it is missing,
				// formatting falls back to the base method.
				teldarel.common.currency c = m_nfc["currency"];
				if (c != null)
				{
					// Reference comparison: this matches the string.Empty returned by
					// DefaultNewRowValue, so a new row shows a formatted zero.
					if (value == (object)string.Empty)
						value = 0.0;
					if (value is double)
					{
						return c.format((double)value);
					}
					else
					{
						if (value is Cabinet)
						{
							CabinetConverter cc = new CabinetConverter();
							cc.NumberFormat = c;
							return cc.ConvertToString(value);
						}
						else
							throw new InvalidOperationException();
					}
				}
			}
			// Reached when there is no format cluster or no currency entry.
			return base.GetFormattedValue(value, rowIndex, ref cellStyle, valueTypeConverter, formattedValueTypeConverter, context);
		}

		/// <summary>
		/// prepares the cell for editing.
		/// </summary>
		/// <param name="rowIndex"></param>
		/// <param name="initialFormattedValue"></param>
		/// <param name="dataGridViewCellStyle"></param>
		public override void InitializeEditingControl(int rowIndex, object initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
		{
			base.InitializeEditingControl(rowIndex, initialFormattedValue, dataGridViewCellStyle);
			// set the necessarry members of the editing control
			CabinetTextGridControl ctrl = this.DataGridView.EditingControl as CabinetTextGridControl;
			// provide the NumberFormatCluster
			ctrl.NFC = m_nfc;
			// for activation through Enter, the cell is not invalidated. We need to hook up 
			// the CurrentCellChanged event and invalidate the cell. That's not our control's job.
			ctrl.DropImmediatly(m_DropImmediatly);
			// The drop-down request is consumed once, so later edits started by keyboard do not
			// open it automatically.
			m_DropImmediatly = false;
			// Throws unless the cell holds a Cabinet or a double.
			ctrl.EditedValue = new CabinetOrDouble(this.Value, rowIndex);
			// A handler is added each time editing starts; any earlier one is removed first, and the
			// handler removes itself once the current cell changes.
			this.DataGridView.CurrentCellChanged -= new EventHandler(DataGridView_CurrentCellChanged);
			this.DataGridView.CurrentCellChanged += new EventHandler(DataGridView_CurrentCellChanged);
		}

		private void DataGridView_CurrentCellChanged(object sender, EventArgs e)
		{
			// Redraws only if the button is still shown as pressed, resetting it to normal.
			DataGridView grid = sender as DataGridView;
			if (grid != null)
				grid.CurrentCellChanged -= new EventHandler(DataGridView_CurrentCellChanged);
			if (m_pressed)
			{
				m_pressed = false;
				this.DataGridView.InvalidateCell(this);
			}
		}

		/// <summary>
		/// defines the custom control this cell class uses as editor
		/// </summary>
		public override Type EditType
		{
			get
			{
				return typeof(CabinetTextGridControl);
			}
		}
		/// <summary>
		/// specify the underlying value type of this cell
		/// </summary>
		public override Type ValueType
		{
			get
			{
				// object, because the cell holds either a Cabinet or a double.
				return typeof(object);
			}
		}
		/// <summary>
		/// defines a proper default value for this type
		/// </summary>
		public override object DefaultNewRowValue
		{
			get
			{
				return String.Empty;
			}
		}
		#endregion
		#region draw our cell

		protected Rectangle DropDownButton(Rectangle cellBounds)
		{
			// The button is the rightmost 18 pixels across the full height; OnMouseDown and Paint
			// must use the same geometry.
			return new Rectangle(cellBounds.Right - 18, cellBounds.Top, 18, cellBounds.Height);
		}

		protected override void OnMouseDown(DataGridViewCellMouseEventArgs e)
		{
			Rectangle bounds = DataGridView.GetCellDisplayRectangle(e.ColumnIndex, e.RowIndex, false);
			// Mouse coordinates are relative to the cell, so the test uses a rectangle at origin
			// 0,0 with the cell's size.
			if (DropDownButton(new Rectangle(0,0,bounds.Width,bounds.Height)).Contains(e.Location))
			{
				if (DataGridView.CurrentCellAddress != new Point(e.ColumnIndex, e.RowIndex))
				{
					// The cell must be current before BeginEdit, otherwise another cell would be
					// edited.
					DataGridView.CurrentCell = DataGridView.Rows[e.RowIndex].Cells[e.ColumnIndex];
				}
				// Both flags are set before BeginEdit, because InitializeEditingControl reads
				// m_DropImmediatly during that call.
				m_DropImmediatly = true;
				m_pressed = true;
				DataGridView.Capture = true;
				DataGridView.InvalidateCell(this);
				DataGridView.BeginEdit(true);
				// for some reason, the Paint method is not called when the cell is in edit mode...
				m_pressed = false;
				DataGridView.InvalidateCell(this);
			}
		}

		protected override void OnMouseUp(DataGridViewCellMouseEventArgs e)
		{
			m_pressed = false;
			DataGridView.Capture = false;
			DataGridView.InvalidateCell(this);
		}

		protected override void Paint(Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex, DataGridViewElementStates cellState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
		{
			base.Paint(graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);
			// The combo button is drawn only on the current, visible cell and only for a Cabinet
			// value; doubles show no button.
			if ((cellState & DataGridViewElementStates.Visible) != 0 && DataGridView.CurrentCell == this)
			{
				if (Value is Cabinet)
				{
					ControlPaint.DrawComboButton(graphics, DropDownButton(cellBounds), m_pressed ? ButtonState.Pushed : ButtonState.Normal);
				}
			}
			// Shifting by -1 draws the grey frame on the top and left edges so neighbouring cells
			// share one line.
			cellBounds.Offset(-1, -1);
			graphics.DrawRectangle(Pens.DarkGray, cellBounds);
		}
		#endregion

		/// <summary>
		/// called by framework to convert the formatted value (selected cabinets by users)
		/// to the real value the DataGridView should hold.
		/// </summary>
		/// <param name="formattedValue"></param>
		/// <param name="cellStyle"></param>
		/// <param name="formattedValueTypeConverter"></param>
		/// <param name="valueTypeConverter"></param>
		/// <returns></returns>
		public override object ParseFormattedValue(object formattedValue, DataGridViewCellStyle cellStyle, TypeConverter formattedValueTypeConverter, TypeConverter valueTypeConverter)
		{
			// Only CabinetOrDouble is accepted; a cabinet wins over the double, otherwise the
			// double is returned, possibly NaN.
			if (formattedValue is CabinetOrDouble)
			{
				CabinetOrDouble value = formattedValue as CabinetOrDouble;
				if (value.CabinetValue != null)
					return value.CabinetValue;
				else
					return value.DoubleValue;
			}
			else
				throw new ArgumentException();
		}
	}
	/// <summary>
	/// custom column class for the CabinetCell celss
	/// </summary>
	public class CabinetColumn : DataGridViewColumn
	{
		private teldarel.common.NumberFormatCluster m_nfc;

		#region constructors
		/// <summary>
		/// constructor with explicit CabinetCell as cell template
		/// </summary>
		public CabinetColumn()
			: base(new CabinetCell())
		{
		}
		#endregion
		#region properties
		/// <summary>
		/// the NumberFormatCluster used for formatting the CabinetCell
		/// </summary>
		public teldarel.common.NumberFormatCluster NFC
		{
			get { return m_nfc; }
			// Also pushes the cluster into the template so cells cloned from it afterwards inherit
			// it; cells already created keep their old value.
			set { m_nfc = value; (CellTemplate as CabinetCell).NFC = value; }
		}
		/// <summary>
		/// the cell template used, always a CabinetCell
		/// </summary>
		public override DataGridViewCell CellTemplate
		{
			get
			{
				return base.CellTemplate;
			}
			set
			{
				// Ensure that the cell used for the template is a CabinetCell. 
				if (value != null &&
					!typeof(CabinetCell).IsAssignableFrom(value.GetType()))
				{
					throw new InvalidCastException("Must be a CustomCell");
				}
				base.CellTemplate = value;
			}
		}
		#endregion
	}
}
