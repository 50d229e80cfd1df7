/*
 * Lets the user comment on an ErrorMessage and send it. Assigning Err fills the comment box from
 * its message and the read-only box from its text. Edits to the comment write back into message,
 * and Send posts the report through Remoting.Send.
 */
namespace Evdavik.Diagnostic
{
	using System;
	using System.Windows.Forms;

	/// <summary>
	/// Error report dialog: the user describes the problem, sees what is sent and sends it.
	/// </summary>
	public class TypedErrorForm : Form
	{
		public readonly TextBox tbComment = new TextBox { Multiline = true, Dock = DockStyle.Top, Height = 100 };
		public readonly TextBox tbDetails = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Dock = DockStyle.Fill };
		public readonly Button btSend = new Button { Text = "Send", Dock = DockStyle.Right };
		private ErrorMessage m_err;

		public TypedErrorForm()
		{
			Text = "Error report";
			ClientSize = new System.Drawing.Size(500, 400);
			var buttons = new Panel { Dock = DockStyle.Bottom, Height = 28 };
			var btCancel = new Button { Text = "Cancel", Dock = DockStyle.Right, DialogResult = DialogResult.Cancel };
			buttons.Controls.AddRange(new Control[] { btSend, btCancel });
			// tbDetails is added first so it is docked last and fills the space the comment box
			// and button panel leave.
			Controls.AddRange(new Control[] { tbDetails, tbComment, buttons });
			CancelButton = btCancel;
			btSend.Click += (s, e) =>
			{
				try
				{
					Remoting.Send(Err);
					// The dialog closes only after a successful send. A failure shows the
					// exception's message and keeps the dialog open for another try.
					DialogResult = DialogResult.OK;
				}
				catch (Exception ex) { MessageBox.Show(this, ex.Message, Text); }
			};
			// Until Err is set, typed comments go nowhere.
			tbComment.TextChanged += (s, e) => { if (m_err != null) m_err.message = tbComment.Text; };
		}

		public ErrorMessage Err
		{
			get { return m_err; }
			set
			{
				m_err = value;
				tbComment.Text = value?.message;
				tbDetails.Text = value?.ToString().Replace("\r\n", Environment.NewLine);
			}
		}
	}
}
