/*
 * Lets the user pick goals by building one checkbox per catalogue rule. Each Ziel pairs a rule
 * with its checkbox, and ziele keeps them in catalogue order. The data property reads the checked
 * boxes into an FRData of rule ids and sets them back from one. OnCultureChanged replaces the
 * label and button texts with translated ones. When the catalogue is missing, no checkboxes are
 * created and data yields an empty selection.
 */
namespace norlebex.FRegeln.forms {
    using Evdavik.BaseCtrl;
    using Evdavik.Basics;
    using Evdavik.Services;
    using System;
    using System.ComponentModel;
    using System.Drawing;
    using System.Runtime.CompilerServices;
    using System.Windows.Forms;
    
    
    public class FaustregelnZiele : BaseControl, Evdavik.ICultureChanged {
        
        private System.ComponentModel.IContainer components;
        
        [AccessedThroughProperty("Label1")]
        private Label _Label1;
        
        [AccessedThroughProperty("Auswerten")]
        private FlatButton _Auswerten;
        
        [AccessedThroughProperty("Buchtipp")]
        private FlatButton _Buchtipp;
        
        public Ziel[] ziele;
        
        public FaustregelnZiele() {
            this.InitializeComponent();
            ResourceCulture.Handle(this);
            Faustregeln f = katalog.Faustregeln;
            // Without a catalogue n is 0, which leaves ziele empty and skips the loop.
            int n = ((f == null) ? 0 : f.regeln.Length);
            ziele = new Ziel[((n - 1) + 1)];
            Regel r;
            // Checkboxes start at y 50, below the label and buttons, three to a row and 200 apart.
            Point pos = new Point(10, 50);
            CheckBox cb;
            int i = 0;
            for (i = 0; (i <= (n - 1)); i++) {
                r = f.regeln[i];
                cb = new CheckBox();
                cb.Location = pos;
                cb.BackColor = Color.Transparent;
                // After the third box of a row (i = 2, 5, ...) the position wraps to x 10 one row
                // lower; boxes 0, 1 and 2 sit at x 10, 210 and 410, and box 3 at (10, 78).
                if (((i % 3) 
                            == 2)) {
                    pos.Y = (pos.Y + 28);
                    pos.X = 10;
                }
                else {
                    pos.X = (pos.X + 200);
                }
                cb.Size = new Size(180, 28);
                cb.Text = r.title;
                this.Controls.Add(cb);
                // Index i of ziele maps to index i of regeln.
                this.ziele[i] = new Ziel(r, cb);
            }
            Auswerten.BackColor = BaseColors.Background;
            Buchtipp.BackColor = BaseColors.Background;
        }
        
        /// <summary>
        ///Overrides dispose to clean up the component list.
        ///</summary>
        protected override void Dispose(bool disposing) {
            if (((disposing == true) 
                        && (this.components != null))) {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }
        
        internal virtual Label Label1 {
            get {
                return this._Label1;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                this._Label1 = value;
            }
        }
        
        internal virtual FlatButton Auswerten {
            get {
                return this._Auswerten;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                this._Auswerten = value;
            }
        }
        
        internal virtual FlatButton Buchtipp {
            get {
                return this._Buchtipp;
            }
            [MethodImpl(MethodImplOptions.Synchronized)]
            set {
                this._Buchtipp = value;
            }
        }
        
        /// <summary>
        ///Required method for Designer support - do not modify
        ///the contents of this method with the code editor.
        ///</summary>
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent() {
            this.Label1 = new Label();
            this.Auswerten = new FlatButton();
            this.Buchtipp = new FlatButton();
            this.SuspendLayout();
            this.Label1.BackColor = Color.Transparent;
            this.Label1.Font = new Font("Arial", 10F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            this.Label1.ForeColor = Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(25)))), ((int)(((byte)(64)))));
            this.Label1.Location = new Point(16, 16);
            this.Label1.Name = "Label1";
            this.Label1.Size = new Size(216, 32);
            this.Label1.TabIndex = 0;
            this.Label1.Text = "Welche Ziele verfolgen Sie mit Ihrem Unternehmen ?";
            this.Auswerten.Location = new Point(264, 16);
            this.Auswerten.Name = "Auswerten";
            this.Auswerten.Size = new Size(112, 24);
            this.Auswerten.TabIndex = 1;
            this.Auswerten.Text = "Auswerten";
            this.Buchtipp.Location = new Point(392, 16);
            this.Buchtipp.Name = "Buchtipp";
            this.Buchtipp.Size = new Size(112, 24);
            this.Buchtipp.TabIndex = 2;
            this.Buchtipp.Text = "Buchtipp";
            this.AutoScroll = true;
            this.Controls.AddRange(new Control[] {
                        this.Buchtipp,
                        this.Auswerten,
                        this.Label1});
            this.Name = "FaustregelnZiele";
            this.Size = new Size(512, 273);
            this.ResumeLayout(false);
        }
        
        /// <summary>
        ///Gets or sets the selected goals through the checkboxes
        ///</summary>
        public FRData data {
            // Ids are collected in checkbox order, which is catalogue order, not the order in
            // which they were checked.
            get {
                System.Collections.Generic.List<int> i = new System.Collections.Generic.List<int>();
                foreach (Ziel j in this.ziele) {
                    if (j.cb.Checked) {
                        i.Add(j.r.id);
                    }
                }
                return new FRData(i.ToArray());
            }
            set {
                // A missing FRData or a null items array clears every checkbox.
                if (((value == null) 
                            || (value.items == null))) {
                    Ziel[] zs = this.ziele;
                    int i = 0;
                    for (i = 0; (i <= (zs.Length - 1)); i++) {
                        zs[i].cb.Checked = false;
                    }
                    return;
                }
                // Viewing the array as IList gives Contains for each rule id; ids absent from the
                // catalogue are ignored, and duplicates in items change nothing.
                System.Collections.IList l = value.items;
                foreach (Ziel z in ziele) {
                    z.cb.Checked = l.Contains(z.r.id);
                }
            }
        }
        
        /// <summary>
        ///called when the culture is changed to update the displayed texts
        ///</summary>
        public void OnCultureChanged() {
            // Looks the texts up by key on each culture change, replacing the German defaults set
            // in InitializeComponent.
            Evdavik.ILocalizeString l = _CentralServices.Translator(Evdavik.Central.Instance);
            Label1.Text = l["VC.WelcheUnternehmensziele"];
            Auswerten.Text = l["VC.Auswerten"];
            Buchtipp.Text = l["VC.Buchtipp"];
        }
        
        /// <summary>
        /// Links a catalogue rule to the checkbox that shows it, so data can map checked state to
        /// rule ids.
        /// </summary>
        public class Ziel {
            
            public CheckBox cb;
            
            public Regel r;
            
            public Ziel(Regel r, CheckBox cb) {
                this.r = r;
                this.cb = cb;
            }
        }
    }
}
