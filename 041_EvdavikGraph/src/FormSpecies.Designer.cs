namespace Evdavik.Graph
{
	partial class FormSpecies
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.splitContainer1 = new System.Windows.Forms.SplitContainer();
			this.treeView1 = new System.Windows.Forms.TreeView();
			this.ButtonClose = new System.Windows.Forms.Button();
			this.PreviewBox = new System.Windows.Forms.GroupBox();
			this.DetailTab = new System.Windows.Forms.TabControl();
			this.PageZoom = new System.Windows.Forms.TabPage();
			this.zoomStepControl1 = new Evdavik.Graph.ZoomStepControl();
			this.PageLine = new System.Windows.Forms.TabPage();
			this.label5 = new System.Windows.Forms.Label();
			this.LineFormBox = new Evdavik.StyleEditor.PaintedListBox();
			this.editLine1 = new Evdavik.StyleEditor.EditLine();
			this.PageFill = new System.Windows.Forms.TabPage();
			this.label1 = new System.Windows.Forms.Label();
			this.NodeFormBox = new Evdavik.StyleEditor.PaintedListBox();
			this.groupBox3 = new System.Windows.Forms.GroupBox();
			this.editFill1 = new Evdavik.StyleEditor.EditFill();
			this.groupBox2 = new System.Windows.Forms.GroupBox();
			this.editLine2 = new Evdavik.StyleEditor.EditLine();
			this.PageFont = new System.Windows.Forms.TabPage();
			this.editFont1 = new Evdavik.StyleEditor.EditFont();
			this.splitContainer1.Panel1.SuspendLayout();
			this.splitContainer1.Panel2.SuspendLayout();
			this.splitContainer1.SuspendLayout();
			this.DetailTab.SuspendLayout();
			this.PageZoom.SuspendLayout();
			this.PageLine.SuspendLayout();
			this.PageFill.SuspendLayout();
			this.groupBox3.SuspendLayout();
			this.groupBox2.SuspendLayout();
			this.PageFont.SuspendLayout();
			this.SuspendLayout();
			// 
			// splitContainer1
			// 
			this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.splitContainer1.Location = new System.Drawing.Point(0, 0);
			this.splitContainer1.Name = "splitContainer1";
			// 
			// splitContainer1.Panel1
			// 
			this.splitContainer1.Panel1.Controls.Add(this.treeView1);
			// 
			// splitContainer1.Panel2
			// 
			this.splitContainer1.Panel2.Controls.Add(this.ButtonClose);
			this.splitContainer1.Panel2.Controls.Add(this.PreviewBox);
			this.splitContainer1.Panel2.Controls.Add(this.DetailTab);
			this.splitContainer1.Size = new System.Drawing.Size(697, 563);
			this.splitContainer1.SplitterDistance = 231;
			this.splitContainer1.TabIndex = 0;
			// 
			// treeView1
			// 
			this.treeView1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.treeView1.HideSelection = false;
			this.treeView1.Location = new System.Drawing.Point(0, 0);
			this.treeView1.Name = "treeView1";
			this.treeView1.ShowRootLines = false;
			this.treeView1.Size = new System.Drawing.Size(231, 563);
			this.treeView1.TabIndex = 0;
			this.treeView1.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.treeView1_AfterSelect);
			// 
			// ButtonClose
			// 
			this.ButtonClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.ButtonClose.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.ButtonClose.Location = new System.Drawing.Point(387, 536);
			this.ButtonClose.Name = "ButtonClose";
			this.ButtonClose.Size = new System.Drawing.Size(75, 23);
			this.ButtonClose.TabIndex = 2;
			this.ButtonClose.Text = "Schließen";
			this.ButtonClose.UseVisualStyleBackColor = true;
			// 
			// PreviewBox
			// 
			this.PreviewBox.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
						| System.Windows.Forms.AnchorStyles.Right)));
			this.PreviewBox.Location = new System.Drawing.Point(0, 389);
			this.PreviewBox.Name = "PreviewBox";
			this.PreviewBox.Size = new System.Drawing.Size(462, 141);
			this.PreviewBox.TabIndex = 1;
			this.PreviewBox.TabStop = false;
			this.PreviewBox.Text = "Vorschau";
			this.PreviewBox.Paint += new System.Windows.Forms.PaintEventHandler(this.groupBox1_Paint);
			// 
			// DetailTab
			// 
			this.DetailTab.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
			this.DetailTab.Controls.Add(this.PageZoom);
			this.DetailTab.Controls.Add(this.PageLine);
			this.DetailTab.Controls.Add(this.PageFill);
			this.DetailTab.Controls.Add(this.PageFont);
			this.DetailTab.Location = new System.Drawing.Point(0, 0);
			this.DetailTab.Name = "DetailTab";
			this.DetailTab.SelectedIndex = 0;
			this.DetailTab.Size = new System.Drawing.Size(462, 387);
			this.DetailTab.TabIndex = 0;
			// 
			// PageZoom
			// 
			this.PageZoom.Controls.Add(this.zoomStepControl1);
			this.PageZoom.Location = new System.Drawing.Point(4, 22);
			this.PageZoom.Name = "PageZoom";
			this.PageZoom.Padding = new System.Windows.Forms.Padding(3);
			this.PageZoom.Size = new System.Drawing.Size(454, 361);
			this.PageZoom.TabIndex = 0;
			this.PageZoom.Text = "Zoom";
			this.PageZoom.UseVisualStyleBackColor = true;
			// 
			// zoomStepControl1
			// 
			this.zoomStepControl1.Location = new System.Drawing.Point(0, 0);
			this.zoomStepControl1.Name = "zoomStepControl1";
			this.zoomStepControl1.Size = new System.Drawing.Size(271, 161);
			this.zoomStepControl1.TabIndex = 0;
			// 
			// PageLine
			// 
			this.PageLine.Controls.Add(this.label5);
			this.PageLine.Controls.Add(this.LineFormBox);
			this.PageLine.Controls.Add(this.editLine1);
			this.PageLine.Location = new System.Drawing.Point(4, 22);
			this.PageLine.Name = "PageLine";
			this.PageLine.Padding = new System.Windows.Forms.Padding(3);
			this.PageLine.Size = new System.Drawing.Size(454, 361);
			this.PageLine.TabIndex = 1;
			this.PageLine.Text = "Line";
			this.PageLine.UseVisualStyleBackColor = true;
			// 
			// label5
			// 
			this.label5.AutoSize = true;
			this.label5.Location = new System.Drawing.Point(14, 160);
			this.label5.Name = "label5";
			this.label5.Size = new System.Drawing.Size(30, 13);
			this.label5.TabIndex = 22;
			this.label5.Text = "Form";
			// 
			// LineFormBox
			// 
			this.LineFormBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.LineFormBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.LineFormBox.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.LineFormBox.Location = new System.Drawing.Point(67, 157);
			this.LineFormBox.Name = "LineFormBox";
			this.LineFormBox.Size = new System.Drawing.Size(121, 21);
			this.LineFormBox.TabIndex = 21;
			this.LineFormBox.ValueModified += new System.EventHandler(this.OnValueModified);
			// 
			// editLine1
			// 
			this.editLine1.Location = new System.Drawing.Point(6, 6);
			this.editLine1.Name = "editLine1";
			this.editLine1.Size = new System.Drawing.Size(192, 154);
			this.editLine1.TabIndex = 0;
			this.editLine1.ValueModified += new System.EventHandler(this.OnValueModified);
			// 
			// PageFill
			// 
			this.PageFill.Controls.Add(this.label1);
			this.PageFill.Controls.Add(this.NodeFormBox);
			this.PageFill.Controls.Add(this.groupBox3);
			this.PageFill.Controls.Add(this.groupBox2);
			this.PageFill.Location = new System.Drawing.Point(4, 22);
			this.PageFill.Name = "PageFill";
			this.PageFill.Size = new System.Drawing.Size(454, 361);
			this.PageFill.TabIndex = 3;
			this.PageFill.Text = "Füllung";
			this.PageFill.UseVisualStyleBackColor = true;
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.Location = new System.Drawing.Point(51, 327);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(30, 13);
			this.label1.TabIndex = 24;
			this.label1.Text = "Form";
			// 
			// NodeFormBox
			// 
			this.NodeFormBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.NodeFormBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.NodeFormBox.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.NodeFormBox.Location = new System.Drawing.Point(104, 324);
			this.NodeFormBox.Name = "NodeFormBox";
			this.NodeFormBox.Size = new System.Drawing.Size(121, 21);
			this.NodeFormBox.TabIndex = 23;
			this.NodeFormBox.ValueModified += new System.EventHandler(this.OnValueModified);
			// 
			// groupBox3
			// 
			this.groupBox3.Controls.Add(this.editFill1);
			this.groupBox3.Location = new System.Drawing.Point(3, 125);
			this.groupBox3.Name = "groupBox3";
			this.groupBox3.Size = new System.Drawing.Size(222, 193);
			this.groupBox3.TabIndex = 5;
			this.groupBox3.TabStop = false;
			this.groupBox3.Text = "Füllung";
			// 
			// editFill1
			// 
			this.editFill1.AutoScroll = true;
			this.editFill1.Location = new System.Drawing.Point(8, 19);
			this.editFill1.Name = "editFill1";
			this.editFill1.Size = new System.Drawing.Size(192, 154);
			this.editFill1.TabIndex = 2;
			this.editFill1.ValueModified += new System.EventHandler(this.OnValueModified);
			// 
			// groupBox2
			// 
			this.groupBox2.Controls.Add(this.editLine2);
			this.groupBox2.Location = new System.Drawing.Point(3, 3);
			this.groupBox2.Name = "groupBox2";
			this.groupBox2.Size = new System.Drawing.Size(222, 116);
			this.groupBox2.TabIndex = 4;
			this.groupBox2.TabStop = false;
			this.groupBox2.Text = "Umriss";
			// 
			// editLine2
			// 
			this.editLine2.Location = new System.Drawing.Point(6, 19);
			this.editLine2.Name = "editLine2";
			this.editLine2.Size = new System.Drawing.Size(192, 94);
			this.editLine2.TabIndex = 3;
			this.editLine2.ValueModified += new System.EventHandler(this.OnValueModified);
			// 
			// PageFont
			// 
			this.PageFont.Controls.Add(this.editFont1);
			this.PageFont.Location = new System.Drawing.Point(4, 22);
			this.PageFont.Name = "PageFont";
			this.PageFont.Size = new System.Drawing.Size(454, 361);
			this.PageFont.TabIndex = 2;
			this.PageFont.Text = "Beschriftung";
			this.PageFont.UseVisualStyleBackColor = true;
			// 
			// editFont1
			// 
			this.editFont1.Location = new System.Drawing.Point(3, 3);
			this.editFont1.Name = "editFont1";
			this.editFont1.Size = new System.Drawing.Size(344, 149);
			this.editFont1.TabIndex = 0;
			this.editFont1.ValueModified += new System.EventHandler(this.OnValueModified);
			// 
			// FormSpecies
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(697, 563);
			this.Controls.Add(this.splitContainer1);
			this.DoubleBuffered = true;
			this.Name = "FormSpecies";
			this.Text = "Objektklassen";
			this.Load += new System.EventHandler(this.FormSpecies_Load);
			this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.FormSpecies_FormClosing);
			this.splitContainer1.Panel1.ResumeLayout(false);
			this.splitContainer1.Panel2.ResumeLayout(false);
			this.splitContainer1.ResumeLayout(false);
			this.DetailTab.ResumeLayout(false);
			this.PageZoom.ResumeLayout(false);
			this.PageLine.ResumeLayout(false);
			this.PageLine.PerformLayout();
			this.PageFill.ResumeLayout(false);
			this.PageFill.PerformLayout();
			this.groupBox3.ResumeLayout(false);
			this.groupBox2.ResumeLayout(false);
			this.PageFont.ResumeLayout(false);
			this.ResumeLayout(false);

		}

		#endregion

		private System.Windows.Forms.SplitContainer splitContainer1;
		private System.Windows.Forms.TreeView treeView1;
		private System.Windows.Forms.TabControl DetailTab;
		private System.Windows.Forms.TabPage PageZoom;
		private System.Windows.Forms.TabPage PageLine;
		private ZoomStepControl zoomStepControl1;
		private Evdavik.StyleEditor.EditLine editLine1;
		private Evdavik.StyleEditor.PaintedListBox LineFormBox;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.TabPage PageFont;
		private Evdavik.StyleEditor.EditFont editFont1;
		private System.Windows.Forms.TabPage PageFill;
		private System.Windows.Forms.GroupBox PreviewBox;
		private Evdavik.StyleEditor.EditFill editFill1;
		private System.Windows.Forms.Button ButtonClose;
		private System.Windows.Forms.Label label1;
		private Evdavik.StyleEditor.PaintedListBox NodeFormBox;
		private System.Windows.Forms.GroupBox groupBox3;
		private System.Windows.Forms.GroupBox groupBox2;
		private Evdavik.StyleEditor.EditLine editLine2;
	}
}
