using System;
using System.Windows.Forms;
using System.Windows.Forms.Design;
using System.Drawing;
using System.ComponentModel;
using System.Diagnostics;

namespace Evdavik.Distribution
{
	/// <summary>
	/// A control showing a Cabinet with a button to drop down its editor.
	/// </summary>
	public class CabinetDropableControl : Control
	{
		// Button part
		internal CheckBox _CheckBox;

		EditorService _EditorService;

		#region member variables
		Cabinet m_Cabinet;
		double m_singlevalue = 0.0;
		#endregion

		#region events
		/// <summary>
		/// fired when a new Cabinet value is set
		/// </summary>
		public event EventHandler ValueModified;
		#endregion
		#region constructors
		/// <summary>
		/// constructs a new control
		/// </summary>
		/// <param name="c">the Cabinet to be used inside the control</param>
		public CabinetDropableControl(Cabinet c)
		{
			_CheckBox = new CheckBox();
			_CheckBox.Appearance = Appearance.Button;
			_CheckBox.TextAlign = ContentAlignment.MiddleCenter;
			// Sized from the control's initial height; the anchor then keeps the button on the
			// right edge as the control resizes.
			_CheckBox.Size = new Size(16, this.Height -2);
			_CheckBox.Location = new Point(Width - 16,1);
			_CheckBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
			_CheckBox.Paint += new PaintEventHandler(_CheckBox_Paint);
			// Set before the handlers are attached, so assigning the initial cabinet does not
			// trigger the drop-down.
			this.Cabinet = c;
			Controls.Add(_CheckBox);

			_CheckBox.CheckStateChanged += new EventHandler(OnCheckStateChanged);
			_EditorService = new EditorService(this);
		}
		/// <summary>
		/// constructs a new empty control
		/// </summary>
		public CabinetDropableControl()
			: this(null)
		{
		}
		#endregion
		private void _CheckBox_Paint(object sender, PaintEventArgs e)
		{
			ControlPaint.DrawComboButton(e.Graphics, _CheckBox.ClientRectangle,
				_CheckBox.CheckState == CheckState.Checked ? ButtonState.Pushed : ButtonState.Normal);
		}
		#region public properties

		/// <summary>
		/// The currently selected cabinet.
		/// </summary>
		[Description("The currently selected color."), Category("Appearance")]
		public Cabinet Cabinet
		{
			get
			{
				return m_Cabinet;
			}
			set
			{
				// Reference comparison; re-assigning the same instance neither raises
				// ValueModified nor re-subscribes.
				if (value != m_Cabinet)
				{
					if (m_Cabinet != null)
					{
						// Unsubscribing the old cabinet keeps it from invalidating this control
						// after it has been replaced.
						m_Cabinet.PropertyChanged -= new PropertyChangedEventHandler(myCabinet_PropertyChanged);
					}
					m_Cabinet = value;
					_CheckBox.Visible = true;
					// Raised before subscribing to the new cabinet.
					if (ValueModified != null) ValueModified(this, EventArgs.Empty);
					if (m_Cabinet != null)
					{
						m_Cabinet.PropertyChanged += new PropertyChangedEventHandler(myCabinet_PropertyChanged);
					}
					Invalidate();
				}
			}
		}

		void myCabinet_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			Invalidate();
		}
		#endregion
		#region member methods

		private void OnCheckStateChanged(object sender, EventArgs e)
		{
			if (_CheckBox.CheckState == CheckState.Checked)
			{
				ShowDropDown();
			}
			else
			{
				CloseDropDown();
			}
		}
		/// <summary>
		/// Open drop-down frame
		/// </summary>
		/// <remarks>
		/// implemented in the easy way it is instantiated each time.
		/// There may be performance issues...
		/// </remarks>
		protected void ShowDropDown()
		{
			try
			{
				CabinetUITypeEditor ci = new CabinetUITypeEditor();
				// Blocks until the drop-down closes, then resets the button; the reset raises
				// CheckStateChanged and so CloseDropDown.
				ci.EditValue(_EditorService, this.Cabinet);
				_CheckBox.CheckState = CheckState.Unchecked;
			}
			catch (Exception ex)
			{
				// Errors are only traced, so the button may stay checked after a failure.
				Trace.WriteLine(ex.ToString());
			}
		}
		/// <summary>
		/// Close drop-down
		/// </summary>
		private void CloseDropDown()
		{
			((IWindowsFormsEditorService)_EditorService).CloseDropDown();
		}
		/// <summary>
		/// helper method to paint the cabinet control
		/// </summary>
		/// <param name="g"></param>
		/// <param name="r"></param>
		/// <param name="value"></param>
		public static void DoPaint(Graphics g, Rectangle r, Cabinet value)
		{
			try
			{
				g.FillRectangle(Brushes.White, r);
				// Nothing beyond the white background is drawn unless a factory is picked.
				if (value != null && value.PickedFactory != null)
				{
					using (Font font = new Font("Arial", 8.25f))
						g.DrawString("00", font, Brushes.Black, r.Left, r.Top);
				}
			}
			catch (Exception)
			{
			}
		}
		#endregion

		#region properties needed to simulate uc.
		/// <summary>
		/// the single pathmember if no uc-like behaviour is wished.
		/// </summary>
		public double SingleValue
		{
			get { return m_singlevalue; }
			set 
			{
				// Setting this field directly skips the property, so the old cabinet is
				// detached here and no invalidate happens.
				if (m_Cabinet != null)
					m_Cabinet.PropertyChanged -= new PropertyChangedEventHandler(myCabinet_PropertyChanged);
				m_Cabinet = null;
				m_singlevalue = value;
				// Hides the drop-down button until a new cabinet is set through Cabinet.
				_CheckBox.Visible = false;
				if (ValueModified != null)
					ValueModified(this, EventArgs.Empty);
			}
		}
		#endregion
	}
}
