using System;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace Evdavik.Distribution
{
	/// <summary>
	/// Implement IWindowsFormsEditorService and provide it as a service to our editors.
	/// This is similar to what is being done in VS.NET designer. 
	/// </summary>
	internal class EditorService : IWindowsFormsEditorService, IServiceProvider
	{
		private Control _Picker;
		private DropDownForm _DropDownHolder;



		private teldarel.common.INumberFormatCluster m_nfc;
		public teldarel.common.INumberFormatCluster NumberFormatCluster
		{
			get { return m_nfc; }
			set { m_nfc = value; }
		}

		public EditorService(Control owner)
		{
			_Picker = owner;
		}

		#region IWindowsFormsEditorService
		void IWindowsFormsEditorService.CloseDropDown()
		{
			// Validating the top-level form before closing commits pending edits in the dropdown
			// control.
			Control parent = GetParentForm(_Picker);
			if (parent is Form)
			{
				(parent as Form).Validate(false);
			}
			if (_DropDownHolder != null)
			{
				_DropDownHolder.CloseDropDown();
			}
		}

		void IWindowsFormsEditorService.DropDownControl(Control control)
		{
			_DropDownHolder = new DropDownForm();
			// The holder takes the editor control's bounds so it starts at the control's size.
			_DropDownHolder.Bounds = control.Bounds;
			_DropDownHolder.SetControl(control);

			Control c = GetParentForm(_Picker);
			if ( (c != null) && (c is Form) )
			{
				_DropDownHolder.Owner = (Form) c;
			}

			PositionDropDownHolder();
			_DropDownHolder.Show();
			// Blocks until the holder is hidden, which makes DropDownControl behave like a modal
			// call to the editor.
			DoModalLoop();
			_DropDownHolder.Validate();
			// The holder is disposed after every drop, so each call builds a new one.
			_DropDownHolder.Dispose();
			_DropDownHolder = null;
		}

		DialogResult IWindowsFormsEditorService.ShowDialog(Form dialog)
		{
			throw new NotSupportedException();
		}

		#endregion

		#region IServiceProvider
		object IServiceProvider.GetService(Type serviceType)
		{
			if (serviceType.Equals(typeof(IWindowsFormsEditorService)))
			{
				return this;
			}
			if (serviceType.Equals(typeof (teldarel.common.INumberFormatCluster)))
			{
				if (m_nfc == null)
					return new teldarel.common.GenericFormatCluster(new teldarel.common.currency());
				else
					return m_nfc;
			}
			return null;
		}
		#endregion

		#region helper methods
		
		private void DoModalLoop()
		{
			while (_DropDownHolder.Visible)
			{
				Application.DoEvents();
				// Waits 5 ms, so the loop does not spin at full CPU while polling Visible (a sleep, as
				// user32's MsgWaitForMultipleObjects is there under Windows only, not under Mono).
				System.Threading.Thread.Sleep(5);
			}
		}

		private void PositionDropDownHolder()
		{
			Point p = _Picker.Parent.PointToScreen(_Picker.Location);
			Rectangle rect = Screen.GetWorkingArea(_Picker.Parent);
			
			// The holder is clamped into the working area horizontally.
			if (p.X < rect.X)
			{
				p.X = rect.X;
			}
			else if ((p.X + _DropDownHolder.Width) > (rect.Right))
			{
				p.X = rect.Right - _DropDownHolder.Width;
			}

			// Opens above the picker when there is no room below it, otherwise just under it.
			if ( (p.Y + _Picker.Height + _DropDownHolder.Height) > (rect.Bottom))
			{
				p.Offset(0, - _DropDownHolder.Height);
			}
			else
			{
				p.Offset(0, _Picker.Height);
			}
		    // don't confuse the bounds with DropHolder.Location, because the picker's screen location 
		    // could very well be negative if you have 3 or more monitors on the machine

			_DropDownHolder.Location = p;
		}

		private Control GetParentForm(Control ctl)
		{
			// Returns the topmost control; this is only a Form if the picker sits in one.
			while (ctl.Parent != null)
			{
				ctl = ctl.Parent;
			}
			return ctl;
		}

		#endregion
	}

}
