/*
 * A scrolling control that holds question controls (WQControl children) and a proceed button.
 * Every keyed accessor goes through FindControl to reach the matching child and reads or writes
 * its antwort, gewicht or Remark value; a key with no match yields null or is ignored. On each
 * layout pass outside design mode, DoLayout sizes the scroll area and places the button. Setting
 * NextNode shows or hides the button, and a click selects that node in its TreeView.
 */
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace WQCtrl
{
    /// <summary>
    /// Ein Control zum Anzeigen von Befragungsmasken
    /// </summary>
    public class WQForm : Evdavik.BaseCtrl.BaseControl
    {
        private System.Windows.Forms.Button ProceedButton;
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Standard-Konstruktor
        /// </summary>
        public WQForm()
        {
            InitializeComponent();
        }

        /// <summary> 
        /// Die verwendeten Ressourcen bereinigen.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
        /// <summary>
        /// Passt das Layout nach dem Anzeigen der Fragen an.
        /// </summary>
        public void DoLayout()
        {
            // Heights are summed rather than bottoms taken, which assumes the questions are
            // stacked without gaps. Example: heights 100, 150 and 50 give MaxHeight 300.
            int MaxBottom = int.MinValue;
            int MaxHeight = 0;
            WQControl LastControl = null;
            foreach (Control c in Controls)
                if (c is WQControl)
                {
                    // Strict comparison, so among children with equal bottoms the first one in
                    // Controls stays LastControl.
                    if (c.Bottom > MaxBottom)
                    {
                        LastControl = (WQControl)c;
                        MaxBottom = c.Bottom;
                    }
                    MaxHeight += c.Height;
                }
            // With no WQControl children nothing changes, and the scroll size and button keep
            // their designer values.
            if (LastControl != null)
            {

                this.AutoScrollMinSize = new Size(400, MaxHeight);
                // Example: MaxHeight 300 and LastControl.RemarkLines 2 give Y = 300 - 35 + 2 * 20
                // = 305. AutoScrollPosition is zero or negative once scrolled, so adding it
                // converts this virtual position to client coordinates.
                ProceedButton.Location = new Point(
                    Width - 110 + AutoScrollPosition.X,
                    MaxHeight - 35 + LastControl.RemarkLines * 20 + AutoScrollPosition.Y);
            }
        }

        /// <summary>
        /// Sucht die Frage mit der jeweiligen Frageschlüsselnummer
        /// </summary>
        /// <param name="nr">Der Frageschlüssel</param>
        /// <returns>Das Control, das die Frage anzeigt</returns>
        protected WQControl FindControl(string nr)
        {
            // Returns the first child whose nr equals the key under ordinal string equality, or
            // null if none does.
            return this.Controls.OfType<WQControl>().FirstOrDefault(c => c.nr == nr);

        }

        #region Vom Komponenten-Designer generierter Code

        /// <summary> 
        /// Erforderliche Methode für die Designerunterstützung. 
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            this.ProceedButton = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // ProceedButton
            // 
            this.ProceedButton.BackColor = System.Drawing.Color.LightSteelBlue;
            this.ProceedButton.ForeColor = System.Drawing.Color.FromArgb(((System.Byte)(0)), ((System.Byte)(51)), ((System.Byte)(0)));
            this.ProceedButton.Location = new System.Drawing.Point(300, 60);
            this.ProceedButton.Name = "ProceedButton";
            this.ProceedButton.Size = new System.Drawing.Size(80, 23);
            this.ProceedButton.TabIndex = 18;
            this.ProceedButton.Text = "Weiter";
            this.ProceedButton.UseVisualStyleBackColor = false;
            this.ProceedButton.Click += new System.EventHandler(this.ProceedButton_Click);
            // 
            // WQForm
            // 
            this.AutoScroll = true;
            this.AutoScrollMinSize = new System.Drawing.Size(400, 100);
            this.Controls.Add(this.ProceedButton);
            this.Name = "WQForm";
            this.Size = new System.Drawing.Size(400, 100);
            this.ResumeLayout(false);

        }
        #endregion

        protected override void OnLayout(LayoutEventArgs levent)
        {
            base.OnLayout(levent);
            // Skipped in the designer, where no questions are present.
            if (!this.DesignMode)
                DoLayout();
        }
        #region Ereignishandler

        private System.Windows.Forms.TreeNode proceednode;

        private void ProceedButton_Click(object sender, System.EventArgs e)
        {
            // Does nothing until NextNode has been given a node.
            if (proceednode != null)
                proceednode.TreeView.SelectedNode = proceednode;
        }
        #endregion

        #region Eigenschaften zum Setzen der Antworten und Gewichte und Konformitätsangaben

        public int? get_antwort(string nr)
        {
            WQControl c = FindControl(nr);
            // An unknown key also returns null, so callers can't tell it apart from a stored null.
            return c == null ? null : c.antwort;

        }
        public void set_antwort(string nr, int? value)
        {
            WQControl c = FindControl(nr);
            // Writes to an unknown key are silently dropped; the other setters behave the same
            // way.
            if (c != null)
                c.antwort = value;
        }
        public int? get_gewicht(string nr)
        {
            WQControl c = FindControl(nr);
            return c == null ? null : c.gewicht;
        }
        public void set_gewicht(string nr, int? value)
        {
            WQControl c = FindControl(nr);
            if (c != null)
                c.gewicht = value;
        }
        public TreeNode NextNode
        {
            get
            {
                return proceednode;
            }
            set
            {
                proceednode = value;
                // The button is visible only while a target node is set.
                ProceedButton.Visible = value != null;
            }
        }

        public string ProceedText
        {
            get
            {
                return ProceedButton.Text;
            }
            set
            {
                ProceedButton.Text = value;
            }
        }

        public string get_remark(string nr)
        {
            WQControl c = FindControl(nr);
            return c == null ? null : c.Remark;
        }
        public void set_remark(string nr, string value)
        {
            WQControl c = FindControl(nr);
            if (c != null)
                c.Remark = value;
        }
        #endregion
    }
}
