using System;
using System.Windows.Forms;
using System.Drawing;

namespace Evdavik.Distribution
{
	/// <summary>
	/// a class that holds our CabinetDropableControl and implements the dataGridViewEditingControl
	/// interface.
	/// </summary>
	class CabinetGridControl : CabinetDropableControl, IDataGridViewEditingControl
	{
		DataGridView dataGridView;
		bool valueChanged;
		int rowIndex;
		protected Timer m_timer;
		bool m_DropImmediatly;

		/// <summary>
		/// Default constructor.
		/// </summary>
		public CabinetGridControl():base()
		{
		}

		/// <summary>
		/// activate dropdown list when value is set
		/// </summary>
		/// <param name="doit"></param>
		public void DropImmediatly(bool doit)
		{
			m_DropImmediatly = doit;
		}

		/// <summary>
		/// EditingControlFormattedValue
		/// </summary>
		public object EditingControlFormattedValue
		{
			get
			{
				// Always null; the value reaches the grid through the cell instead.
				return null;
			}
			set
			{
			}
		}

		/// <summary>
		/// GetEditingControlFormattedValue
		/// </summary>
		/// <param name="context"></param>
		/// <returns></returns>
		public object GetEditingControlFormattedValue(DataGridViewDataErrorContexts context)
		{
			return EditingControlFormattedValue;
		}

		/// <summary>
		/// ApplyCellStyleToEditingControl
		/// </summary>
		/// <param name="dataGridViewCellStyle"></param>
		public void ApplyCellStyleToEditingControl(DataGridViewCellStyle dataGridViewCellStyle)
		{
			this.Font = dataGridViewCellStyle.Font;
		}

		/// <summary>
		/// property EditingControlRowIndex
		/// </summary>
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
		/// <summary>
		/// EditingControlWantsInputKey
		/// </summary>
		/// <param name="key"></param>
		/// <param name="dataGridViewWantsInputKey"></param>
		/// <returns></returns>
        public bool EditingControlWantsInputKey(Keys key, bool dataGridViewWantsInputKey)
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
                    // Navigation keys stay in the control; other keys go to the grid when it wants
                    // them.
                    return !dataGridViewWantsInputKey;
            }
        }
		/// <summary>
		/// PrepareEditingControlForEdit
		/// </summary>
		/// <param name="selectAll">ignored</param>
		public void PrepareEditingControlForEdit(bool selectAll)
		{
			if (m_DropImmediatly)
			{
				// The delay lets the grid finish showing the editor before the drop-down opens. A
				// new timer is made on each call; any earlier one is released first.
				if (m_timer != null)
				{
					m_timer.Dispose();
				}
				m_timer = new System.Windows.Forms.Timer();
				m_timer.Interval = 100;
				m_timer.Start();
				m_timer.Tick += new EventHandler(m_timer_Tick);
			}
		}

		void m_timer_Tick(object sender, EventArgs e)
		{
			// Stopped first so the drop-down opens only once.
			Timer timer = (Timer)sender;
			timer.Stop();
			timer.Dispose();
			// Checking the box opens the drop-down through OnCheckStateChanged.
			_CheckBox.Focus();	// hides cell editor
			_CheckBox.CheckState = CheckState.Checked;
		}

		/// <summary>
		/// the control is not repositioned when the value changes
		/// </summary>
		public bool RepositionEditingControlOnValueChange
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// accessor to the datagridview our control is hosted by.
		/// </summary>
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

		/// <summary>
		/// Accessor for the valueChanged member.
		/// </summary>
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
		/// <summary>
		/// returns the overriden focus cursor.
		/// </summary>
		public Cursor EditingPanelCursor
		{
			get
			{
				return base.Cursor;
			}
		}
	}
}
