/*
 * Edits a ToolbarOptions object through two checkboxes and a combo box. Assigning TBO copies
 * Visible, UseLargeIcons and TextAlign into the controls, and OnApply writes the current control
 * values back into that same object. Both do nothing while the options are null.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;

namespace Evdavik.BasicApp
{
	public class ToolPage : System.Windows.Forms.UserControl
	{
		internal System.Windows.Forms.GroupBox GroupBox1;
		internal System.Windows.Forms.CheckBox LargeIcons;
		internal System.Windows.Forms.CheckBox ShowToolbar;
		internal System.Windows.Forms.ComboBox ToolbarTextAlign;
		private System.ComponentModel.IContainer components = null;
		protected ToolbarOptions tboptions;

		public ToolbarOptions TBO
		{
			get { return tboptions; }
			set 
			{ 
				tboptions = value; 

				if (value!=null) 
				{
					ShowToolbar.Checked = tboptions.Visible;
					LargeIcons.Checked = tboptions.UseLargeIcons;
					// TextAlign is used directly as the list position, so it must be -1 or a valid
					// index into ToolbarTextAlign's items, otherwise setting SelectedIndex throws.
					ToolbarTextAlign.SelectedIndex = tboptions.TextAlign;
				}
			}
		}

		/// <summary>
		/// bOK is never read, so every call copies the same values.
		/// </summary>
		public void OnApply(bool bOK)
		{
			if (tboptions!=null)
			{
				tboptions.Visible=ShowToolbar.Checked;
				tboptions.UseLargeIcons=LargeIcons.Checked;
				tboptions.TextAlign=ToolbarTextAlign.SelectedIndex;
			}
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
			this.LargeIcons = new System.Windows.Forms.CheckBox();
			this.GroupBox1 = new System.Windows.Forms.GroupBox();
			this.ToolbarTextAlign = new System.Windows.Forms.ComboBox();
			this.ShowToolbar = new System.Windows.Forms.CheckBox();
			this.GroupBox1.SuspendLayout();
			this.SuspendLayout();
			// 
			// LargeIcons
			// 
			this.LargeIcons.Location = new System.Drawing.Point(32, 56);
			this.LargeIcons.Name = "LargeIcons";
			this.LargeIcons.Size = new System.Drawing.Size(176, 24);
			this.LargeIcons.TabIndex = 5;
			this.LargeIcons.Text = "Große Symbole verwenden";
			// 
			// GroupBox1
			// 
			this.GroupBox1.Controls.AddRange(new System.Windows.Forms.Control[] {
																					this.ToolbarTextAlign});
			this.GroupBox1.Location = new System.Drawing.Point(16, 80);
			this.GroupBox1.Name = "GroupBox1";
			this.GroupBox1.Size = new System.Drawing.Size(256, 80);
			this.GroupBox1.TabIndex = 4;
			this.GroupBox1.TabStop = false;
			this.GroupBox1.Text = "Beschriftung";
			// 
			// ToolbarTextAlign
			// 
			this.ToolbarTextAlign.ItemHeight = 13;
			this.ToolbarTextAlign.Location = new System.Drawing.Point(16, 32);
			this.ToolbarTextAlign.Name = "ToolbarTextAlign";
			this.ToolbarTextAlign.Size = new System.Drawing.Size(224, 21);
			this.ToolbarTextAlign.TabIndex = 0;
			// 
			// ShowToolbar
			// 
			this.ShowToolbar.Location = new System.Drawing.Point(32, 24);
			this.ShowToolbar.Name = "ShowToolbar";
			this.ShowToolbar.Size = new System.Drawing.Size(192, 24);
			this.ShowToolbar.TabIndex = 3;
			this.ShowToolbar.Text = "Werkzeugleiste anzeigen";
			// 
			// ToolPage
			// 
			this.Controls.AddRange(new System.Windows.Forms.Control[] {
																		  this.LargeIcons,
																		  this.GroupBox1,
																		  this.ShowToolbar});
			this.Name = "ToolPage";
			this.Size = new System.Drawing.Size(312, 200);
			this.GroupBox1.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
