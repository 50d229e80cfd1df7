using System;
using System.Linq;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;
using System.Drawing.Design;
using System.Diagnostics;

namespace Evdavik.Distribution
{
	/// <summary>
	/// Shows a cabinet with a toggle button styled as a combo button. Checking it opens the
	/// drop-down editor and unchecking it closes the drop-down.
	/// </summary>
	public class CabinetDropableControl : Control
	{
		internal CheckBox _CheckBox;
		private EditorService _EditorService;
		private Cabinet m_Cabinet;
		private double m_singlevalue;

		public event EventHandler ValueModified;
		#region Constructor
		public CabinetDropableControl (Cabinet c)
		{
			// create the drop button
			_CheckBox = new CheckBox ();
			_CheckBox.Appearance = Appearance.Button;
			_CheckBox.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
			// Sized from the control at construction; anchoring then keeps the button on the right
			// edge.
			_CheckBox.Size = new Size (16, Height - 2);
			_CheckBox.Location = new Point (Width - 16, 1);
			_CheckBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
			_CheckBox.Paint += _CheckBox_Paint;
			// Assigned before anyone can subscribe to ValueModified, so this first assignment
			// notifies nobody.
			this.Cabinet = c;

			// add the drop button
			this.Controls.Add (_CheckBox);

			// register the OnCheckStateChanged event
			_CheckBox.CheckStateChanged += OnCheckStateChanged;

			// create the EditorService
			_EditorService = new EditorService (this);
		}

		private void _CheckBox_Paint (object sender, PaintEventArgs e)
		{
			ControlPaint.DrawComboButton (e.Graphics, _CheckBox.ClientRectangle, _CheckBox.CheckState == CheckState.Checked ? ButtonState.Pushed : ButtonState.Normal);
		}

		public CabinetDropableControl()
			: this(null)
		{}
		#endregion Constructor

		#region Appearance
		[Description ("The currently selected color."), Category ("Appearance")]
		public Cabinet Cabinet
		{
			get
			{
				return m_Cabinet;
			}
			set
			{
				// Assigning the same instance does nothing. Otherwise the handler moves to the new
				// cabinet and ValueModified fires.
				if (value != m_Cabinet)
				{
					if (m_Cabinet != null)
					{
						m_Cabinet.PropertyChanged -= myCabinet_PropertyChanged;
					}
					m_Cabinet = value;
					_CheckBox.Visible = true;
					if (ValueModified != null)
					{
						ValueModified (this, EventArgs.Empty);
					}
					if (m_Cabinet != null)
					{
						m_Cabinet.PropertyChanged += myCabinet_PropertyChanged;
					}
					Invalidate ();
				}
			}
		}

		void myCabinet_PropertyChanged (object sender, PropertyChangedEventArgs e)
		{
			this.Invalidate ();
		}
		#endregion Appearance

		#region Event handling
		/// <summary>
		/// everytime the drop button is clicked, we want to open/close the dropdown
		/// </summary>
		private void OnCheckStateChanged (object sender, EventArgs e)
		{
			if (_CheckBox.CheckState == CheckState.Checked)
				ShowDropDown ();
			else
				CloseDropDown ();
		}
		#endregion Event handling

		#region Dropdown handling

		protected void ShowDropDown ()
		{
			try {
				// The editor edits the cabinet in place. Unchecking the button afterwards raises
				// CheckStateChanged again, which closes the drop-down.
				var editor = new CabinetUITypeEditor ();

				// edit the value, the editor and the EditorService cooperate so that the users
				//selects a value from a dropdown and press enter - or escape to cancel
				editor.EditValue (_EditorService, Cabinet);

				// mark the checkbox as unchecked
				_CheckBox.CheckState = System.Windows.Forms.CheckState.Unchecked;
			} catch (Exception ex) {
				Trace.WriteLine (ex.ToString ());
			}
		}

		private void CloseDropDown ()
		{
			// close the dropdown
			((System.Windows.Forms.Design.IWindowsFormsEditorService)_EditorService).CloseDropDown ();
		}

		#endregion Dropdown handling




		#region Static Methods
		/// <summary>
		/// renders a cabinet
		/// </summary>
		/// <param name="g">the device context</param>
		/// <param name="r">the rectangle for the cabinet</param>
		/// <param name="value">the cabinet to be rendered</param>
		public static void DoPaint (Graphics g, Rectangle r, Cabinet value)
		{
			try {
				g.FillRectangle (Brushes.White, r);
				if (value != null && value.PickedFactory!=null) {
					using (Font font = new Font ("Arial", 8.25f))
						g.DrawString ("00", font, Brushes.Black, r.Left, r.Top);
				}
			} catch (Exception) {
			}
		}
		#endregion Static Methods

		public double SingleValue
		{
			get
			{
				return m_singlevalue;
			}
			set
			{
				// Sets the field rather than the Cabinet property, so ValueModified fires only
				// once, from this setter. The old cabinet is detached here.
				if (m_Cabinet != null)
					m_Cabinet.PropertyChanged -= myCabinet_PropertyChanged;
				m_Cabinet = null;
				m_singlevalue = value;
				_CheckBox.Visible = false;
				if (ValueModified != null)
				{
					ValueModified (this, EventArgs.Empty);
				}
			}
		}
	}
}
