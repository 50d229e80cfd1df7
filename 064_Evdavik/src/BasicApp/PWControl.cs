/*
 * Provides a user control with a checkbox, two masked password boxes and their labels, where the
 * checkbox decides whether the password fields can be used. EnablePassword copies the checkbox
 * state onto all four controls, and both OnLoad and the CheckedChanged handler call it.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.ComponentModel;

namespace Evdavik.BasicApp
{
	public class PWControl : System.Windows.Forms.UserControl
	{
		private System.ComponentModel.IContainer components;
		public System.Windows.Forms.Label LabelPasswort1;
		public System.Windows.Forms.Label LabelPasswort2;
		public System.Windows.Forms.TextBox password1;
		public System.Windows.Forms.TextBox password2;
		public System.Windows.Forms.CheckBox usepassword;

		private void EnablePassword()
		{
			LabelPasswort1.Enabled = usepassword.Checked;
			LabelPasswort2.Enabled = usepassword.Checked;
			password1.Enabled = usepassword.Checked;
			password2.Enabled = usepassword.Checked;
		}
		protected override void OnLoad(EventArgs e)
		{
			// Runs before base.OnLoad so the controls' enabled states already match the checkbox
			// when Load handlers run.
			EnablePassword();
			base.OnLoad(e);
		}

		private void usepassword_CheckedChanged(
			object sender,
			EventArgs e)
		{
			EnablePassword();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code

		[System.Diagnostics.DebuggerStepThrough()]
		 void InitializeComponent()
		{
			this.LabelPasswort2 = new System.Windows.Forms.Label();
			this.LabelPasswort1 = new System.Windows.Forms.Label();
			this.password2 = new System.Windows.Forms.TextBox();
			this.password1 = new System.Windows.Forms.TextBox();
			this.usepassword = new System.Windows.Forms.CheckBox();
			this.SuspendLayout();
			// 
			// LabelPasswort2
			// 
			this.LabelPasswort2.Location = new System.Drawing.Point(26, 52);
			this.LabelPasswort2.Name = "LabelPasswort2";
			this.LabelPasswort2.Size = new System.Drawing.Size(80, 16);
			this.LabelPasswort2.TabIndex = 22;
			this.LabelPasswort2.Text = "Wiederholung";
			// 
			// LabelPasswort1
			// 
			this.LabelPasswort1.Location = new System.Drawing.Point(26, 28);
			this.LabelPasswort1.Name = "LabelPasswort1";
			this.LabelPasswort1.Size = new System.Drawing.Size(80, 16);
			this.LabelPasswort1.TabIndex = 20;
			this.LabelPasswort1.Text = "Passwort";
			// 
			// password2
			// 
			this.password2.Location = new System.Drawing.Point(122, 48);
			this.password2.Name = "password2";
			this.password2.PasswordChar = '*';
			this.password2.TabIndex = 21;
			this.password2.Text = "";
			// 
			// password1
			// 
			this.password1.Location = new System.Drawing.Point(122, 24);
			this.password1.Name = "password1";
			this.password1.PasswordChar = '*';
			this.password1.TabIndex = 19;
			this.password1.Text = "";
			// 
			// usepassword
			// 
			this.usepassword.Name = "usepassword";
			this.usepassword.Size = new System.Drawing.Size(252, 24);
			this.usepassword.TabIndex = 18;
			this.usepassword.Text = "Programmstart durch Passwort schützen";
			// 
			// PWControl
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
					this.LabelPasswort2,
					this.LabelPasswort1,
					this.password2,
					this.password1,
					this.usepassword});
			this.Name = "PWControl";
			this.Size = new System.Drawing.Size(238, 80);
			this.ResumeLayout(false);

		}
		#endregion

	}
}
