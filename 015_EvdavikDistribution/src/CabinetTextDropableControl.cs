/*
 * A text box that edits a CabinetOrDouble and carries a combo-arrow button at its right edge,
 * shown only when the value holds a cabinet. Checking the button hands that cabinet to
 * CabinetUITypeEditor through EditorService, and unchecking closes the dropdown. Assigning
 * EditedValue moves the PropertyChanged subscription to the new cabinet and raises ValueModified.
 * A change in the cabinet only repaints, and the text is left to subclasses such as
 * CabinetTextGridControl.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Evdavik.Distribution
{
	/// <summary>
	/// Summary description for CabinetTextDropableControl.
	/// </summary>
	[Browsable(false)]
	public class CabinetTextDropableControl : TextBox
	{
		internal CheckBox _CheckBox;
        private EditorService _EditorService;
	    private CabinetOrDouble m_editedvalue;
		public event EventHandler ValueModified;

		/// <summary>
		/// The button's position is taken from the text box's size at this point and is then kept
		/// at the right by its anchors.
		/// </summary>
		public CabinetTextDropableControl(CabinetOrDouble c):base()
		{
            _CheckBox = new CheckBox();

			_CheckBox.Appearance = Appearance.Button;
			_CheckBox.TextAlign = ContentAlignment.MiddleCenter;
			_CheckBox.Size = new Size(16, Height - 2);
			_CheckBox.Location = new Point(Width - 16, 1);
			_CheckBox.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
            _CheckBox.Paint +=new PaintEventHandler(_CheckBox_Paint);

			// Set before the button is added, so it starts hidden unless a cabinet is given and
			// ValueModified has no subscriber yet.
			EditedValue = c;

			Controls.Add(_CheckBox);
			_CheckBox.CheckStateChanged += new EventHandler(OnCheckStateChanged);
            _EditorService = new EditorService(this);
		}

	    public CabinetTextDropableControl() : this(null)
	    {
	    }


	    /// <summary>
	    /// Returns the stored cluster, which may be null, unlike the editor service's GetService,
	    /// which substitutes a default.
	    /// </summary>
	    public teldarel.common.INumberFormatCluster NFC
	    {
	        get { return _EditorService.NumberFormatCluster; }
	        set { _EditorService.NumberFormatCluster = value; }
	    }

        private void _CheckBox_Paint(object sender, PaintEventArgs e)
        {
            ControlPaint.DrawComboButton(e.Graphics, this._CheckBox.ClientRectangle,this._CheckBox.CheckState == CheckState.Checked ? ButtonState.Pushed : ButtonState.Normal);
        }

		[Browsable(false)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public CabinetOrDouble EditedValue
        {
            get	{ return m_editedvalue; }
            set
            {
                // There is no equality check: reassigning the same value detaches and reattaches
                // its handler, so it stays subscribed once, and ValueModified fires again.
                if ((m_editedvalue!=null)&&(m_editedvalue.CabinetValue!=null))
                    m_editedvalue.CabinetValue.PropertyChanged -=new PropertyChangedEventHandler(myCabinet_PropertyChanged);
                m_editedvalue = value;
                // The dropdown button is shown only for a cabinet value.
                _CheckBox.Visible = (m_editedvalue != null) && (m_editedvalue.CabinetValue != null);
                ValueModified?.Invoke(this,EventArgs.Empty);
                if ((m_editedvalue != null) && (m_editedvalue.CabinetValue != null))
                    m_editedvalue.CabinetValue.PropertyChanged += myCabinet_PropertyChanged;
				Invalidate();
            }
        }

        /// <summary>
        /// Only repaints; the text is not rewritten from the cabinet.
        /// </summary>
        private void myCabinet_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            Invalidate();
        }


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



		protected void ShowDropDown()
		{
            try
            {
                CabinetUITypeEditor edit = new CabinetUITypeEditor();
                // A missing value or cabinet throws into the catch below, so the button is not
                // reset and stays checked until it is clicked again.
                if (m_editedvalue == null)
                    throw new ArgumentNullException();
                
	            if (m_editedvalue.CabinetValue == null)
		            throw new ArgumentNullException();

                edit.EditValue(_EditorService,m_editedvalue.CabinetValue);
                _CheckBox.CheckState = CheckState.Unchecked;
            }
	        catch (Exception ex)
            {
                System.Diagnostics.Trace.WriteLine(ex.ToString());
            }
		}

		private void CloseDropDown()
		{
			// somebody else closed the dropdown.
			((System.Windows.Forms.Design.IWindowsFormsEditorService) _EditorService).CloseDropDown();
		}


        /// <summary>
        /// Draws the 16-pixel arrow over the text only while focused, on top of what base.OnPaint
        /// drew.
        /// </summary>
        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (Focused)
            {
                ControlPaint.DrawComboButton(e.Graphics, new Rectangle(Width - 16, 0, 16, 16), this._CheckBox.CheckState == CheckState.Checked ? ButtonState.Pushed : ButtonState.Normal);
            }
            
        }

		/// <summary>
		/// Draws the same as CabinetTextControl.DoPaint: a white fill, then "00" when the cabinet
		/// has a picked factory.
		/// </summary>
		public static void DoPaint(Graphics g,Rectangle r,Cabinet value)
		{
			try
			{
				g.FillRectangle(Brushes.White,r);
				if ((value != null)&&(value.PickedFactory!=null))
				{
					using (Font f = new Font("Arial",8.25f)) g.DrawString("00", f,Brushes.Black,new PointF(r.Left,r.Top));
				}
			}
			catch (Exception)
			{
				;
			}
		}

	}
}
