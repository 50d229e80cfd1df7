/*
 * Shows either a cabinet or a plain double in a right-aligned text box, with a small button drawn
 * as a combo arrow at its right edge. In cabinet mode the text comes from CabinetConverter, using
 * the "currency" format that EditorService supplies, and it is refreshed on the cabinet's
 * PropertyChanged. Checking the button hands the cabinet to CabinetUITypeEditor.EditValue with the
 * EditorService, and unchecking closes the dropdown. The Cabinet and SingleValue setters move the
 * subscription, raise ValueModified and refresh the text, while typed text is written back only
 * when the text box is validated.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Windows.Forms;

namespace Evdavik.Distribution
{
	/// <summary>
	/// Summary description for CabinetEdit.
	/// This class implements a text control for an CabinetDistribution.
	/// You can associate it with a complete CabinetDistribution or just with a
	/// double value.
	/// </summary>
	public class CabinetTextControl : Control
	{


		#region windows forms controls
		// las not least, the regular control themselfs.
		internal CheckBox _CheckBox;
		internal TextBox _TextBox;
		#endregion
        private EditorService _EditorService;
	  


		#region public event information
		/// <summary>
		/// Raised by the Cabinet and SingleValue setters before the text is refreshed, not when
		/// typed text is committed.
		/// </summary>
		public event EventHandler ValueModified;
		#endregion
		#region private field information
		/// <summary>
		/// A non-null value means cabinet mode; m_singlevalue is shown and set only while this is
		/// null.
		/// </summary>
		private Cabinet m_Cabinet;
		double m_singlevalue;
		#endregion
		public CabinetTextControl() : this(null)
		{
		}
		public CabinetTextControl(Cabinet c):base()
		{
			Size = new System.Drawing.Size(100, 20);
			_CheckBox = new CheckBox();
			_CheckBox.Appearance = Appearance.Button;
			_CheckBox.TextAlign = ContentAlignment.MiddleCenter;
			// With the 100-pixel width the button spans x 82 to 98 and the text box x 1 to 81, and
			// the anchors keep that layout on resize.
			_CheckBox.Size = new Size(16, Height);
			_CheckBox.Location = new Point(Width - 18, 1);
			_CheckBox.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right);
            _CheckBox.Paint +=new PaintEventHandler(_CheckBox_Paint);
            _CheckBox.Visible = true;


			Controls.Add(_CheckBox);
			_CheckBox.CheckStateChanged += new EventHandler(OnCheckStateChanged);

			_TextBox = new TextBox();
			_TextBox.Size = new Size(Width - 20, 20);
			_TextBox.Anchor = (AnchorStyles.Left | AnchorStyles.Right);
			_TextBox.Location = new Point(1, 1);
			_TextBox.Padding = new Padding(1);
			_TextBox.Validated += new EventHandler(_TextBox_Validated);
			_TextBox.TextAlign = HorizontalAlignment.Right;
			Controls.Add(_TextBox);
            // Created before the Cabinet setter runs, so UpdateText can already ask it for the
            // number format.
            _EditorService = new EditorService(this);
			// With c null the setter sees no change, so neither ValueModified nor UpdateText runs,
			// and the text box stays empty until SingleValue or Cabinet is set.
			this.Cabinet = c;
		}



        /// <summary>
        /// Kept in the editor service; setting it does not refresh the text, and it is read at the
        /// next UpdateText or validation.
        /// </summary>
        public teldarel.common.INumberFormatCluster NumberFormatCluster
        {
            get
            {
                return _EditorService.NumberFormatCluster;
            }
            set
            {
                _EditorService.NumberFormatCluster = value;
            }
        }

		/// <summary>
		/// TryParse only gates the commit, so unparseable text is left as typed. In cabinet mode
		/// the raw text, not d, goes to ConvertFromTo with the "currency" format; in single mode d
		/// is stored without raising ValueModified.
		/// </summary>
		private void _TextBox_Validated(object sender, EventArgs e)
		{
			double d;
			if (double.TryParse(_TextBox.Text, out d))
			{
                teldarel.common.INumberFormatCluster nfc = null;
                if (_EditorService != null)
                    nfc = (teldarel.common.INumberFormatCluster)((IServiceProvider)_EditorService).GetService(typeof (teldarel.common.INumberFormatCluster));
			    if (m_Cabinet != null)
			    {
                    CabinetConverter cc = new CabinetConverter();
                    if (nfc!=null)
                        cc.NumberFormat = nfc["currency"];
                    cc.ConvertFromTo(null, null, _TextBox.Text, m_Cabinet);
                }
				else
					m_singlevalue = d;
			}
		}

        private void _CheckBox_Paint(object sender, PaintEventArgs e)
        {
            if (m_Cabinet!=null)
                ControlPaint.DrawComboButton(e.Graphics, this._CheckBox.ClientRectangle,this._CheckBox.CheckState == CheckState.Checked ? ButtonState.Pushed : ButtonState.Normal);
        }

        public Cabinet Cabinet
        {
	        get { return m_Cabinet; }
	        set {
		        if (value != m_Cabinet)
		        {
			        // Detached first, so the old cabinet stops refreshing this control.
			        if (m_Cabinet != null) m_Cabinet.PropertyChanged -= myCabinet_PropertyChanged;
			        m_Cabinet = value;
			        ValueModified?.Invoke(this, EventArgs.Empty);
			        if (m_Cabinet != null)
			        {
				        m_Cabinet.PropertyChanged += myCabinet_PropertyChanged;
				        _CheckBox.Visible = true;
			        }
			        UpdateText();
		        }
	        }
        }

        /// <summary>
        /// Always switches to single-value mode, even for an equal value, and raises ValueModified
        /// each time.
        /// </summary>
        public double SingleValue
		{
			get { return m_singlevalue; }
			set
			{
                // Detaches the old cabinet's PropertyChanged handler and clears the field.
                if (m_Cabinet != null) m_Cabinet.PropertyChanged -= myCabinet_PropertyChanged;
                m_Cabinet = null;
                m_singlevalue = value;
                _CheckBox.Visible = false;
                ValueModified?.Invoke(this, EventArgs.Empty);
                UpdateText();
			}
		}

		#region private methods & callback methods

		private void UpdateText()
		{
            teldarel.common.INumberFormatCluster nfc = null;
            if (_EditorService != null)
                nfc = (teldarel.common.INumberFormatCluster)((IServiceProvider)_EditorService).GetService(typeof (teldarel.common.INumberFormatCluster));

			if (m_Cabinet != null)
			{
                CabinetConverter cc = new CabinetConverter();
                if (nfc != null)
                    cc.NumberFormat = nfc["currency"];
				_TextBox.Text = cc.ConvertToString(m_Cabinet);
				// Only a cabinet with the fixed distribution ("fix", as the cabinet names it; the
				// list's "Fix" too) can be typed into; any other is read-only and beige.
				_TextBox.ReadOnly = !string.Equals(m_Cabinet.Picked, "fix", StringComparison.OrdinalIgnoreCase);
				_TextBox.BackColor = _TextBox.ReadOnly ? Color.Beige : Color.White;
			}
			else
			{
				_TextBox.Text = m_singlevalue.ToString();
				_TextBox.ReadOnly = false;
				_TextBox.BackColor = Color.White;                
			}
			Invalidate();
		}

		private void myCabinet_PropertyChanged(object sender, PropertyChangedEventArgs e)
		{
			UpdateText();
		}

		private void OnCheckStateChanged(object sender, EventArgs e)
		{
			// Unchecking calls CloseDropDown, including when ShowDropDown resets the button itself
			// after the editor returns.
			if (_CheckBox.CheckState == CheckState.Checked) ShowDropDown();
			else CloseDropDown();
		}
		
		/// <summary>
		/// called when the user clicks the dropdown button.
		/// </summary>
		protected void ShowDropDown()
		{
            // The button is unchecked only when EditValue returns normally; exceptions are traced,
            // not rethrown.
            try
            {
                CabinetUITypeEditor edit = new CabinetUITypeEditor();
                edit.EditValue(_EditorService, this.Cabinet);
                _CheckBox.CheckState = CheckState.Unchecked;
            }
            catch (Exception ex)
            {
                Trace.WriteLine(ex.ToString());
            }
		}

		/// <summary>
		/// Goes through the interface because EditorService implements CloseDropDown explicitly;
		/// that method validates the top-level form and hides any open holder.
		/// </summary>
		private void CloseDropDown()
		{
			// somebody else closed the dropdown.
			((System.Windows.Forms.Design.IWindowsFormsEditorService) _EditorService).CloseDropDown();

		}

		#endregion

		#region cabinet stuff...

		/// <summary>
		/// Fills r with white and, when the cabinet has a picked factory, writes "00" in 8.25-point
		/// Arial at its top-left corner; drawing errors are swallowed.
		/// </summary>
		public static void DoPaint(Graphics g, Rectangle r, Cabinet value)
		{
			try
			{
				g.FillRectangle(Brushes.White, r);
				if (value != null && value.PickedFactory != null)
				{
					using (Font f = new Font("Arial", 8.25f))
						g.DrawString("00", f, Brushes.Black, new PointF(r.Left, r.Top));
				}
			}
			catch (Exception)
			{
				;
			}
		}

		#endregion
	}

}
