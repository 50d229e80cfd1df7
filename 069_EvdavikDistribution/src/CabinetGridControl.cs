/*
 * Turns the drop-down cabinet control into a DataGridView editing control. It stores the row, grid
 * and changed flag that the grid assigns and keeps navigation keys for itself. When asked to drop
 * immediately, it opens the drop-down shortly after editing begins.
 */
using System.Windows.Forms;
using teldarel.common;
using System;

namespace Evdavik.Distribution
{
	internal class CabinetGridControl : CabinetDropableControl, IDataGridViewEditingControl
	{
		private DataGridView dataGridView;
		private bool valueChanged ;
		private int rowIndex;
		private bool m_DropImmediatly = false;
		public CabinetGridControl()
		{
		}

		public void DropImmediatly (bool doit)
		{
			m_DropImmediatly = doit;
		}
		public object EditingControlFormattedValue
		{
			get
			{
				// Always null, and assignments are ignored, so the grid gets no value back through
				// this member.
				return null;
			}
			set
			{
			}
		}

		public object GetEditingControlFormattedValue (DataGridViewDataErrorContexts context)
		{
			return EditingControlFormattedValue;
		}

		public void ApplyCellStyleToEditingControl (DataGridViewCellStyle dataGridViewCellStyle)
		{
			this.Font = dataGridViewCellStyle.Font;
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
			}
		}

		public bool EditingControlWantsInputKey (Keys key, bool dataGridViewWantsInputKey)
		{
			Keys keyCode = key & Keys.KeyCode;
			switch (keyCode)
			{
				case Keys.Left:
				case Keys.Up:
				case Keys.Down:
				case Keys.Right:
				case Keys.Home:
				case Keys.End:
				case Keys.PageDown:
				case Keys.PageUp:
					return true;
				default:
					// Any other key goes to this control only when the grid does not claim it.
					return !dataGridViewWantsInputKey;
			}
		}

		public void PrepareEditingControlForEdit (bool selectAll)
		{
			// Nothing here clears the flag, so each later edit on this instance starts the timer
			// again until DropImmediatly(false) is called.
			if (m_DropImmediatly) {
				// Opens the drop-down 100 ms later, after this call has returned and the grid has
				// finished starting the edit. Any earlier timer is released first.
				if (m_timer != null)
					m_timer.Dispose();
				m_timer = new System.Windows.Forms.Timer();
				m_timer.Interval = 100;
				m_timer.Start();
				m_timer.Tick += m_timer_Tick;
			}
		}

		private void m_timer_Tick(object sender, EventArgs e)
		{
			Timer timer = (Timer)sender;
			timer.Stop();
			timer.Dispose();
			// Checking the box raises CheckStateChanged, which opens the drop-down. Because the
			// handler stops and disposes its own timer, it runs only once.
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
				return valueChanged;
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
				return base.Cursor;
			}
		}
		protected System.Windows.Forms.Timer m_timer;
	}
}
