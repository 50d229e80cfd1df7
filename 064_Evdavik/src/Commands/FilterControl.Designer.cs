namespace Evdavik.Commands
{
    partial class FilterControl {
        /// <summary> 
        /// Erforderliche Designervariable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        internal System.Windows.Forms.ComboBox columnsBox;
        internal System.Windows.Forms.TextBox filterBox;
        internal System.Windows.Forms.ComboBox comparerBox;
        /// <summary> 
        /// Verwendete Ressourcen bereinigen.
        /// </summary>
        /// <param name="disposing">True, wenn verwaltete Ressourcen gelöscht werden sollen; andernfalls False.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null)) {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Vom Komponenten-Designer generierter Code

        /// <summary> 
        /// Erforderliche Methode für die Designerunterstützung. 
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.columnsBox = new System.Windows.Forms.ComboBox();
            this.filterBox = new System.Windows.Forms.TextBox();
            this.comparerBox = new System.Windows.Forms.ComboBox();
            this.SuspendLayout();
            // 
            // columnsBox
            // 
            this.columnsBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.columnsBox.FormattingEnabled = true;
            this.columnsBox.Location = new System.Drawing.Point(2, 2);
            this.columnsBox.Name = "columnsBox";
            this.columnsBox.Size = new System.Drawing.Size(121, 21);
            this.columnsBox.TabIndex = 0;
            this.columnsBox.DropDown += new System.EventHandler(this.columnsBox_DropDown);
            this.columnsBox.DropDownClosed += new System.EventHandler(this.columnsBox_DropDownClosed);
            // 
            // filterBox
            // 
            this.filterBox.Location = new System.Drawing.Point(222, 3);
            this.filterBox.Name = "filterBox";
            this.filterBox.Size = new System.Drawing.Size(129, 20);
            this.filterBox.TabIndex = 2;
            // 
            // comparerBox
            // 
            this.comparerBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comparerBox.FormattingEnabled = true;
            this.comparerBox.Location = new System.Drawing.Point(129, 2);
            this.comparerBox.Name = "comparerBox";
            this.comparerBox.Size = new System.Drawing.Size(87, 21);
            this.comparerBox.TabIndex = 3;
            this.comparerBox.DropDown += new System.EventHandler(this.comparerBox_DropDown);
            this.comparerBox.DropDownClosed += new System.EventHandler(this.comparerBox_DropDownClosed);
            // 
            // FilterControl
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.comparerBox);
            this.Controls.Add(this.filterBox);
            this.Controls.Add(this.columnsBox);
            this.Name = "FilterControl";
            this.Size = new System.Drawing.Size(356, 27);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
}
