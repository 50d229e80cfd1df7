/*
 * A borderless form, kept out of the taskbar, that holds one editor control inside a bordered
 * panel while EditorService keeps it open by polling Visible. It hides itself on Escape, on
 * CloseDropDown, or when it loses activation while owning no other forms, and hiding ends that
 * wait.
 */
using System;
using System.Windows.Forms;


namespace Evdavik.Distribution
{
	#region DropDownForm



	/// <summary>
	/// This form is used as ditro down holder for our editor. It is similar to what is
	/// being used in VS.NET designer.
	/// This is supposed to be used only internally.
	/// </summary>	
	internal sealed class DropDownForm : Form
	{
		private Control m_ctrl;

		#region Constructor

		public DropDownForm()
		{
			FormBorderStyle = FormBorderStyle.None;
			ShowInTaskbar = false;
			KeyPreview = true;
			StartPosition = FormStartPosition.Manual;
			Panel p = new Panel();
			p.BorderStyle = BorderStyle.FixedSingle;
			p.Dock = DockStyle.Fill;
			Controls.Add(p);
		}

		#endregion

		#region setting the control
		
		public void SetControl(Control ctl)
		{
			if (m_ctrl != null) m_ctrl.SizeChanged -= m_ctrl_SizeChanged;
			m_ctrl = ctl;
			// Controls[0] is the docked panel made in the constructor.
			Controls[0].Controls.Add(ctl);
			if (m_ctrl != null) m_ctrl.SizeChanged += m_ctrl_SizeChanged;
		}

		private void m_ctrl_SizeChanged(object sender, System.EventArgs e)
		{
			// The form follows the control's size with 6 pixels to spare, so a 200 by 100 control
			// gives a 206 by 106 form.
			Size = new System.Drawing.Size(((Control) sender).Width + 6, ((Control) sender).Height + 6);
		}
		#endregion

		#region to close the form...

		public void CloseDropDown()
		{
			Hide();
		}

		#endregion

		#region window messages

		protected override void OnKeyDown(KeyEventArgs e)
		{
			base.OnKeyDown(e);
			if ((e.Modifiers == Keys.None) && (e.KeyCode == Keys.Escape))
			{
				Hide();
			}
		}

		/// <summary>
		/// True when some ancestor of c is this form; false once the parent chain ends.
		/// </summary>
		private bool IsChild(Control c)
		{
			do
			{
				if (c == null) return false;
				c = c.Parent;
			
			} while (this != c);
			return true;
		}
		protected override void OnDeactivate(EventArgs e)
		{
			// While it owns a form, such as a nested dropdown, losing activation does not close
			// it.
			if (OwnedForms.Length == 0)
			{
				if (Owner is DropDownForm)
					Owner.Activate();
				Owner = null;
				base.OnDeactivate(e);
				Hide();
			}
			else
				base.OnDeactivate (e);
		}

		private void DropDownForm_Deactivate(object sender, EventArgs e)
		{
			(sender as Form).Deactivate -= new EventHandler(DropDownForm_Deactivate);
			if (Visible)
			{
				if (IsChild(ActiveControl))
				{
					(this.ActiveControl as Form).Deactivate += new EventHandler(DropDownForm_Deactivate);
				}
				else
				{
					Owner = null;
					Hide();
				}
			}
		}
		#endregion
       }
	#endregion
}
