using System.ComponentModel;

namespace norlebex.Risiken.MoveableTree
{
	
	partial class MoveableTree
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private IContainer components = null;

		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		/// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
		protected override void Dispose(bool disposing)
		{
			if (disposing && components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Component Designer generated code

		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.CmbJAPositions = new System.Windows.Forms.ComboBox();
			this.CmdLoad = new System.Windows.Forms.Button();
			this.CmdSave = new System.Windows.Forms.Button();
			this.moveableGrid1 = new MoveableGrid.MoveableGrid();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.CmbJAJahr = new System.Windows.Forms.ComboBox();
			this.ChkRebuildTree = new System.Windows.Forms.CheckBox();
			this.RadDependencyTree = new System.Windows.Forms.RadioButton();
			this.RadFormulaTree = new System.Windows.Forms.RadioButton();
			this.label3 = new System.Windows.Forms.Label();
			this.ZoomBox = new System.Windows.Forms.ComboBox();
			this.SuspendLayout();
			// 
			// CmbJAPositions
			// 
			this.CmbJAPositions.FormattingEnabled = true;
			this.CmbJAPositions.Location = new System.Drawing.Point(93, 15);
			this.CmbJAPositions.Name = "CmbJAPositions";
			this.CmbJAPositions.Size = new System.Drawing.Size(465, 21);
			this.CmbJAPositions.TabIndex = 0;
			this.CmbJAPositions.SelectionChangeCommitted += new System.EventHandler(this.CmbJAPositions_SelectionChangeCommitted);
			// 
			// CmdLoad
			// 
			this.CmdLoad.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.CmdLoad.Location = new System.Drawing.Point(23, 420);
			this.CmdLoad.Name = "CmdLoad";
			this.CmdLoad.Size = new System.Drawing.Size(143, 23);
			this.CmdLoad.TabIndex = 1;
			this.CmdLoad.Text = "Baum Laden";
			this.CmdLoad.UseVisualStyleBackColor = true;
			this.CmdLoad.Click += new System.EventHandler(this.CmdLoad_Click);
			// 
			// CmdSave
			// 
			this.CmdSave.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
			this.CmdSave.Location = new System.Drawing.Point(23, 391);
			this.CmdSave.Name = "CmdSave";
			this.CmdSave.Size = new System.Drawing.Size(144, 23);
			this.CmdSave.TabIndex = 2;
			this.CmdSave.Text = "Baum Speichern";
			this.CmdSave.UseVisualStyleBackColor = true;
			this.CmdSave.Click += new System.EventHandler(this.CmdSave_Click);
			// 
			// moveableGrid1
			// 
			this.moveableGrid1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
						| System.Windows.Forms.AnchorStyles.Left)
						| System.Windows.Forms.AnchorStyles.Right)));
			this.moveableGrid1.AutoScroll = true;
			this.moveableGrid1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
			this.moveableGrid1.GridSize = new System.Drawing.Size(100, 100);
			this.moveableGrid1.Location = new System.Drawing.Point(183, 42);
			this.moveableGrid1.Name = "moveableGrid1";
			this.moveableGrid1.Size = new System.Drawing.Size(439, 401);
			this.moveableGrid1.TabIndex = 3;
			this.moveableGrid1.Zoom = 1F;
			// 
			// label1
			// 
			this.label1.AutoSize = true;
			this.label1.BackColor = System.Drawing.Color.Transparent;
			this.label1.Location = new System.Drawing.Point(20, 18);
			this.label1.Name = "label1";
			this.label1.Size = new System.Drawing.Size(47, 13);
			this.label1.TabIndex = 4;
			this.label1.Text = "Zielwert:";
			// 
			// label2
			// 
			this.label2.AutoSize = true;
			this.label2.BackColor = System.Drawing.Color.Transparent;
			this.label2.Location = new System.Drawing.Point(20, 40);
			this.label2.Name = "label2";
			this.label2.Size = new System.Drawing.Size(30, 13);
			this.label2.TabIndex = 5;
			this.label2.Text = "Jahr:";
			// 
			// CmbJAJahr
			// 
			this.CmbJAJahr.FormattingEnabled = true;
			this.CmbJAJahr.Location = new System.Drawing.Point(23, 56);
			this.CmbJAJahr.Name = "CmbJAJahr";
			this.CmbJAJahr.Size = new System.Drawing.Size(143, 21);
			this.CmbJAJahr.TabIndex = 6;
			this.CmbJAJahr.SelectionChangeCommitted += new System.EventHandler(this.CmbJAJahr_SelectionChangeCommitted);
			// 
			// ChkRebuildTree
			// 
			this.ChkRebuildTree.AutoSize = true;
			this.ChkRebuildTree.BackColor = System.Drawing.Color.Transparent;
			this.ChkRebuildTree.Location = new System.Drawing.Point(23, 93);
			this.ChkRebuildTree.Name = "ChkRebuildTree";
			this.ChkRebuildTree.Size = new System.Drawing.Size(145, 17);
			this.ChkRebuildTree.TabIndex = 7;
			this.ChkRebuildTree.Text = "automatisch aktualisieren";
			this.ChkRebuildTree.UseVisualStyleBackColor = false;
			this.ChkRebuildTree.CheckedChanged += new System.EventHandler(this.ChkRebuildTree_CheckedChanged);
			// 
			// RadDependencyTree
			// 
			this.RadDependencyTree.AutoSize = true;
			this.RadDependencyTree.BackColor = System.Drawing.Color.Transparent;
			this.RadDependencyTree.Location = new System.Drawing.Point(23, 146);
			this.RadDependencyTree.Name = "RadDependencyTree";
			this.RadDependencyTree.Size = new System.Drawing.Size(118, 17);
			this.RadDependencyTree.TabIndex = 8;
			this.RadDependencyTree.TabStop = true;
			this.RadDependencyTree.Text = "Abhängigkeitsbaum";
			this.RadDependencyTree.UseVisualStyleBackColor = false;
			this.RadDependencyTree.CheckedChanged += new System.EventHandler(this.RadDependencyTree_CheckedChanged);
			// 
			// RadFormulaTree
			// 
			this.RadFormulaTree.AutoSize = true;
			this.RadFormulaTree.BackColor = System.Drawing.Color.Transparent;
			this.RadFormulaTree.Location = new System.Drawing.Point(23, 170);
			this.RadFormulaTree.Name = "RadFormulaTree";
			this.RadFormulaTree.Size = new System.Drawing.Size(82, 17);
			this.RadFormulaTree.TabIndex = 9;
			this.RadFormulaTree.TabStop = true;
			this.RadFormulaTree.Text = "Formelbaum";
			this.RadFormulaTree.UseVisualStyleBackColor = false;
			this.RadFormulaTree.CheckedChanged += new System.EventHandler(this.RadFormulaTree_CheckedChanged);
			// 
			// label3
			// 
			this.label3.AutoSize = true;
			this.label3.BackColor = System.Drawing.Color.Transparent;
			this.label3.Location = new System.Drawing.Point(20, 222);
			this.label3.Name = "label3";
			this.label3.Size = new System.Drawing.Size(34, 13);
			this.label3.TabIndex = 10;
			this.label3.Text = "Zoom";
			// 
			// ZoomBox
			// 
			this.ZoomBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.ZoomBox.FormattingEnabled = true;
			this.ZoomBox.Location = new System.Drawing.Point(23, 238);
			this.ZoomBox.Name = "ZoomBox";
			this.ZoomBox.Size = new System.Drawing.Size(121, 21);
			this.ZoomBox.TabIndex = 11;
			this.ZoomBox.SelectedIndexChanged += new System.EventHandler(this.ZoomBox_SelectedIndexChanged);
			// 
			// MoveableTree
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.ZoomBox);
			this.Controls.Add(this.label3);
			this.Controls.Add(this.RadFormulaTree);
			this.Controls.Add(this.RadDependencyTree);
			this.Controls.Add(this.ChkRebuildTree);
			this.Controls.Add(this.CmbJAJahr);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.moveableGrid1);
			this.Controls.Add(this.CmdSave);
			this.Controls.Add(this.CmdLoad);
			this.Controls.Add(this.CmbJAPositions);
			this.Name = "MoveableTree";
			this.Size = new System.Drawing.Size(641, 456);
			this.ResumeLayout(false);
			this.PerformLayout();

		}

		

		#endregion

		private System.Windows.Forms.ComboBox CmbJAPositions;
		private System.Windows.Forms.Button CmdLoad;
		private System.Windows.Forms.Button CmdSave;
		private MoveableGrid.MoveableGrid moveableGrid1;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.ComboBox CmbJAJahr;
		private System.Windows.Forms.CheckBox ChkRebuildTree;
		private System.Windows.Forms.RadioButton RadDependencyTree;
		private System.Windows.Forms.RadioButton RadFormulaTree;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.ComboBox ZoomBox;
	}
}
