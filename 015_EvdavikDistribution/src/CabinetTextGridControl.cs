using System.Drawing;
using System.Windows.Forms;

namespace Evdavik.Distribution
{
	/// <summary>
	/// Summary description for DataGridCabinetTextControl.
	/// </summary>
	/// 
	internal class CabinetTextGridControl : Evdavik.Distribution.CabinetTextDropableControl, IDataGridViewEditingControl
	{
	
		#region Attribute
		private DataGridView dataGridView=null;
		private bool valueChanged=false;
		private int rowIndex;
		private	bool m_DropImmediatly = false;
		protected Timer m_timer;
		#endregion


		public CabinetTextGridControl():base()
		{
		}

		public void DropImmediatly(bool doit)
		{
			m_DropImmediatly = doit;
		}
		#region IDataGridViewEditingControl Members
	

		
		public object EditingControlFormattedValue 
		{
			get
			{
				return this.EditedValue;
			}
			set
			{
				// Mono sets it last as the edit begins, after the row index has cleared the edited value (.NET never sets it):
				// under Mono the editor takes up the current cell's text and value here, as .NET's text-box cell and CabinetCell give them;
				// the text is selected, so that typing replaces it, as it does on .NET.
				if (System.Type.GetType("Mono.Runtime") == null)
					throw new System.NotSupportedException();
				Text = dataGridView.CurrentCell.FormattedValue as string;
				SelectAll();
				EditedValue = new CabinetOrDouble(dataGridView.CurrentCell.Value, rowIndex);
			}
		}

		public object GetEditingControlFormattedValue(DataGridViewDataErrorContexts context)
		{
			return this.EditingControlFormattedValue;
		}

		public void ApplyCellStyleToEditingControl(DataGridViewCellStyle dataGridViewCellStyle)
		{
			Font = dataGridViewCellStyle.Font;
		}

		public int EditingControlRowIndex
		{
			get
			{
				return rowIndex;
			}

			set
			{
				rowIndex = value;
				// Every row change clears the edited value, which also hides the button and raises
				// ValueModified.
				EditedValue = null;

			}
		}

		public bool EditingControlWantsInputKey(Keys key, bool dataGridViewWantsInputKey)
		{
			Keys keyPressed = key & Keys.KeyCode;

			// Navigation keys stay with the control so moving the caret does not leave the cell.
			if (keyPressed == Keys.PageUp ||
				keyPressed == Keys.PageDown ||
				keyPressed == Keys.End ||
				keyPressed == Keys.Home ||
				keyPressed == Keys.Left ||
				keyPressed == Keys.Up ||
				keyPressed == Keys.Right ||
				keyPressed == Keys.Down)
			{
				return true;
			}

			// behaves most like the Excel cell
			return !dataGridViewWantsInputKey;
		}

		public void PrepareEditingControlForEdit(bool selectAll)
		{

			// well, this is the row where the user just enteres the edit mode
			if (m_DropImmediatly)
			{
				// Reset first so that setting Checked on the tick is a real change and opens the
				// dropdown.
				_CheckBox.CheckState=CheckState.Unchecked;
				// The 100 ms delay lets the grid finish showing the control before the dropdown
				// opens.
				if (m_timer != null)
					m_timer.Dispose();
				m_timer = new Timer();
				m_timer.Interval = 100;
				m_timer.Start();
				// A new timer is made for each edit; the earlier one is released above, and each is
				// disposed on its tick.
				m_timer.Tick+=new System.EventHandler(m_timer_Tick);
			}
		}

		private void m_timer_Tick(object sender, System.EventArgs e)
		{
			// Stopped on the first tick, so it fires only once.
			Timer timer = (Timer)sender;
			timer.Stop();
			timer.Dispose();
			_CheckBox.Focus();
			_CheckBox.CheckState = CheckState.Checked;
		}
		public bool RepositionEditingControlOnValueChange
		{
			get
			{
				return false;
			}
		}

		public DataGridView EditingControlDataGridView
		{
			get
			{
				return dataGridView;
			}
			set
			{
				dataGridView = value;
			}
		}

		public bool EditingControlValueChanged
		{
			get
			{
				return valueChanged ;
			}
			set
			{
				valueChanged = value;
			}
		}

		public Cursor EditingPanelCursor
		{
			get
			{
				return Cursor;
			}
		}
		#endregion	

#region drawing the dropdown button

		protected override void OnPaint(PaintEventArgs e)
		{
			if (Focused)
			{
				// Drawn without calling base, so only the 18-pixel button is painted while
				// focused.
				ControlPaint.DrawComboButton(e.Graphics, new Rectangle(Width - 18, 0, 18, 18), _CheckBox.CheckState == CheckState.Checked ? ButtonState.Pushed : ButtonState.Normal);
			}
		}
#endregion

		protected override void OnTextChanged(System.EventArgs e)
		{
			base.OnTextChanged (e);
			if (EditedValue != null)
			{
				// Without a format cluster the text is parsed with the current culture.
				if (NFC == null)
				{
					double dx;
                    if (double.TryParse(Text,out dx))
                    {
                        if (EditedValue.CabinetValue == null)
                        {
                            EditedValue.DoubleValue = dx;
                        }
                        else
                        {
                            // For a cabinet value the number becomes the fixed value, whatever
                            // distribution is picked.
                            EditedValue.CabinetValue.FixedValue = dx;
                        }
                    }
				}
				else
				{
					Evdavik.Formatting.INumberConvertible<double> x = NFC.Default;
					double y;
					// A value that does not parse is left unchanged, but the cell is still marked
					// dirty.
					if (x != null && Evdavik.Formatting.NumberFormatExtension.TryParse(x, Text, out y))
					{
						if (EditedValue.CabinetValue == null)
						{
							EditedValue.DoubleValue = y;
						}
						else
						{
							EditedValue.CabinetValue.FixedValue = y;
						}
					}
				}
			}
				// Runs for every text change, even with no edited value; the grid must be set by
				// then or this throws.
				valueChanged = true;
				EditingControlDataGridView.NotifyCurrentCellDirty(true);
		}
	}

    
}
