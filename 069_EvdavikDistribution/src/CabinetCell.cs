using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;


namespace Evdavik.Distribution
{
	/// <summary>
	/// Grid cell whose value is either a double or a Cabinet. A drop-down button is drawn only
	/// while the cell is current and holds a Cabinet.
	/// </summary>
	public class CabinetCell : DataGridViewTextBoxCell
	{
		public teldarel.common.INumberFormatCluster NFC { get; set; }

		public CabinetCell ()
			: base ()
		{
		}

		public override object Clone ()
		{
			// The number format cluster is copied by hand, because cells made from the column
			// template get it only through Clone.
			CabinetCell cell = (CabinetCell)base.Clone ();
			cell.NFC = NFC;
			return cell;
		}

		protected override object GetFormattedValue (object value, int rowIndex, ref DataGridViewCellStyle cellStyle, TypeConverter valueTypeConverter, TypeConverter formattedValueTypeConverter, DataGridViewDataErrorContexts context)
		{
			if (NFC != null) {
				Evdavik.Formatting.INumberConvertible<double> nf = NFC ["currency"];
				if (nf!=null) {
					// An empty string, the new-row default, is shown as a formatted zero.
					if (string.Equals (value as string, string.Empty)) {
						value = 0.0;
					}
					if (value is double) {
						double val = (double)value;
						return nf.Format (val, false);
					} else if (value is Cabinet) {
						CabinetConverter cc = new CabinetConverter ();
						cc.NumberFormat = nf;
						return cc.ConvertToString (value);
					}
					// With a currency format present, any value other than an empty string, a
					// double or a Cabinet throws.
					throw new System.InvalidOperationException ();
				}
			}
			return base.GetFormattedValue (value, rowIndex, ref cellStyle, valueTypeConverter, formattedValueTypeConverter, context);
		}
		/// <summary>
		/// Set by a click on the drop-down button and used up by the next editing-control setup.
		/// </summary>
		bool m_DropImmediatly = false;
		public override void InitializeEditingControl (Int32 rowIndex, Object initialFormattedValue, DataGridViewCellStyle dataGridViewCellStyle)
		{
			// Mono's text-box cell puts a text box of its own in place of this cell's editor (its base cell only checks that
			// there is one), so under Mono the base is left out; the editor takes up its text when Mono sets its formatted value.
			if (Type.GetType ("Mono.Runtime") == null)
				base.InitializeEditingControl (rowIndex, initialFormattedValue, dataGridViewCellStyle);
			var ctl = this.DataGridView.EditingControl as CabinetTextGridControl;
			ctl.NFC = NFC;
			ctl.DropImmediatly (m_DropImmediatly);
			m_DropImmediatly = false;
			// Value must be a Cabinet or a double here, or the CabinetOrDouble constructor throws.
			ctl.EditedValue = new CabinetOrDouble (Value, rowIndex);
			this.DataGridView.CurrentCellChanged -= DataGridView_CurrentCellChanged;
			this.DataGridView.CurrentCellChanged += DataGridView_CurrentCellChanged;
		}

		private void DataGridView_CurrentCellChanged (object sender, EventArgs e)
		{
			// Clears the pressed look if the current cell moves while the button is held. The handler
			// removes itself once the current cell changes.
			var grid = sender as DataGridView;
			if (grid != null)
				grid.CurrentCellChanged -= DataGridView_CurrentCellChanged;
			if (m_pressed) {
				m_pressed = false;
				DataGridView.InvalidateCell (this);
			}
		}
		/// <summary>The current new row's item, once added, gives the value, as on .NET (Mono gives the new row's default, which no editor takes).</summary>
		protected override object GetValue (int rowIndex)
		{
			object item = DataGridView != null && rowIndex == DataGridView.NewRowIndex && rowIndex == DataGridView.CurrentCellAddress.Y ? DataGridView.Rows [rowIndex].DataBoundItem : null;
			return item != null && !string.IsNullOrEmpty (OwningColumn.DataPropertyName) ? TypeDescriptor.GetProperties (item) [OwningColumn.DataPropertyName].GetValue (item) : base.GetValue (rowIndex);
		}
		public override Type EditType
		{
			get
			{
				// Return the type of the editing control that CabinetCell uses.
				return typeof (CabinetTextGridControl);
			}
		}
		public override Type ValueType
		{
			get
			{
				// Return the type of the value that CabinetCell contains.
				return typeof (object);
			}
		}
		public override object DefaultNewRowValue
		{
			get
			{
				// Use an empty string as the default value.
				return string.Empty;
			}
		}

		protected Rectangle DropDownButton (Rectangle cellBounds)
		{
			// The button is the rightmost 18 pixels at full height. For example, a cell 100 wide
			// gives a button from x 82 to 100.
			return new Rectangle (cellBounds.Right - 18, cellBounds.Top, 18, cellBounds.Height);
		}
		protected bool m_pressed = false;
		protected override void OnMouseDown (System.Windows.Forms.DataGridViewCellMouseEventArgs e)
		{
			Rectangle cellBounds = DataGridView.GetCellDisplayRectangle (e.ColumnIndex, e.RowIndex, false);
			// The mouse location is relative to the cell, so the button test uses a rectangle
			// starting at 0,0.
			if (DropDownButton (new Rectangle (0, 0, cellBounds.Width, cellBounds.Height)).Contains (e.Location)) {
				// This cell is made current first, so that BeginEdit edits this cell.
				if (this.DataGridView.CurrentCellAddress != new Point (e.ColumnIndex, e.RowIndex)) {
					DataGridView.CurrentCell = DataGridView.Rows [e.RowIndex].Cells [e.ColumnIndex];
				}
				m_DropImmediatly = true;
				m_pressed = true;
				DataGridView.Capture = true;
				DataGridView.InvalidateCell (this);
				// BeginEdit sets up the editing control, which takes the drop-immediately flag.
				// The pressed look then ends.
				DataGridView.BeginEdit (true);
				m_pressed = false;
				DataGridView.InvalidateCell (this);
			}

		}
		protected override void OnMouseUp (System.Windows.Forms.DataGridViewCellMouseEventArgs e)
		{
			m_pressed = false;
			DataGridView.Capture = false;
			DataGridView.InvalidateCell (this);
		}

		protected override void Paint (Graphics graphics, Rectangle clipBounds, Rectangle cellBounds, int rowIndex, DataGridViewElementStates cellState, object value, object formattedValue, string errorText, DataGridViewCellStyle cellStyle, DataGridViewAdvancedBorderStyle advancedBorderStyle, DataGridViewPaintParts paintParts)
		{
			base.Paint (graphics, clipBounds, cellBounds, rowIndex, cellState, value, formattedValue, errorText, cellStyle, advancedBorderStyle, paintParts);
			if ((cellState & (DataGridViewElementStates.Visible)) != 0 && DataGridView.CurrentCell == this && this.Value is Cabinet) {
				Rectangle cb = DropDownButton (cellBounds);
				ControlPaint.DrawComboButton (graphics, cb, m_pressed ? ButtonState.Pushed : ButtonState.Normal);
			}
			// Draws a dark gray frame shifted one pixel up and to the left.
			cellBounds.Offset (-1, -1);
			graphics.DrawRectangle (Pens.DarkGray, cellBounds);
		}

		public override object ParseFormattedValue (object formattedValue, DataGridViewCellStyle cellStyle, TypeConverter formattedValueTypeConverter, TypeConverter valueTypeConverter)
		{
			// Accepts only the CabinetOrDouble the editing control returns. A Cabinet takes
			// precedence over the double.
			if (!(formattedValue is CabinetOrDouble)) {
				throw new System.ArgumentException ();
			}
			var ctl = formattedValue as CabinetOrDouble;
			if (ctl.CabinetValue != null) {
				return ctl.CabinetValue;
			} else {
				return ctl.DoubleValue;
			}
		}
	}
}
