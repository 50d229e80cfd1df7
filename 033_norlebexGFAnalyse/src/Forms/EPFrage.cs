/*
 * A user control that shows one question with a weight dropdown and a MultiRadioControl, and
 * copies answers between them and an Erfolgspotential. The constructor fills the labels and the
 * control's items from a Frage. SetData must run before GetData: it passes the Geschaeftsfelder
 * list to the nested MyFeld, and GetData throws unless it gets a list equal to that one. When
 * perSGF is set, one answer is kept per list entry; otherwise one answer is kept under index 0.
 */
#region

using System;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using norlebex.GFAnalyse.definition;
using Microsoft.VisualBasic.CompilerServices;
using Evdavik;
using Evdavik.Basics;
using Evdavik.BaseCtrl;

#endregion

namespace norlebex.GFAnalyse.Forms
{
    public class EPFrage : UserControl, ICultureChanged
    {
        /// <summary>
        /// When true, answers are stored per entry of the SGF list, keyed by each entry's index;
        /// when false, a single answer is stored under index 0.
        /// </summary>
        private readonly bool perSGF;

        /// <summary>
        /// Holds the option texts from the Frage and the last SGF list applied, so SetSGF can tell
        /// when the MRC options must be rebuilt.
        /// </summary>
        private readonly MyFeld feld;
        private readonly string identifier;

        private IContainer components;
        public EPFrage(Frage frage, bool ohnegewicht)
        {
            InitializeComponent();
            ResourceCulture.Handle(this);
            Left = 2;
            GroupBox1.Width = Width - 10;
            identifier = frage.Nr;
            Frage.Text = frage.Nr;
            Dock = DockStyle.Top;
            perSGF = frage.PerSGF;
            Titel.Text = frage.Titel;
            FrageText.Text = frage.Text;
            // The height of the whole control follows the MRC height through this handler.
            MRC.SizeChanged += OnMRCSizeChanged;
            if (ohnegewicht)
            {
                gewicht.Visible = false;
                // The title takes over the 95 pixels that the hidden weight dropdown would use.
                Titel.Width += 95;
            }

            feld = new MyFeld(frage);

            MRC.Items = feld.MRCItems();
            Titel.BackColor = BaseColors.Background;
            GroupBox1.BackColor = BaseColors.LighterBackground;
            MRC.BackColor = BaseColors.LightestBackground;
        }

        public string nr => identifier;

        public void GetData(Geschaeftsfelder SGF, Erfolgspotential ep)
        {
            // Before SetData has run, MyFeld has no list yet and Equals returns false, so this
            // throws.
            if (!feld.Equals(SGF)) throw new InvalidOperationException();
            // The dropdown index 0..2 is stored as weight 1..3. With no selection the index is -1,
            // so 0 is stored.
            ep.SetWichtung(identifier, gewicht.SelectedIndex + 1);
            if (perSGF)
            {
                // Check i is paired with the entry's own index, not with i. For example, entries
                // with indexes 4 and 7 store checks 0 and 1 under 4 and 7.
                for (var i = 0; i < SGF.Length; i++) ep.SetOption(identifier, SGF[i].index, MRC.get_check(i));
                return;
            }

            ep.SetOption(identifier, 0, MRC.get_check(0));
        }

        public void OnCultureChanged()
        {
            var lookup = Evdavik.Services._CentralServices.Translator(Central.Instance);
            // Clearing the items also drops the selected weight, so it is put back afterwards.
            var selected = gewicht.SelectedIndex;
            gewicht.Items.Clear();
            gewicht.Items.AddRange(new object[]
            {
                lookup["VC.Unwichtig"],
                lookup["VC.Wichtig"],
                lookup["VC.SehrWichtig"]
            });
            gewicht.SelectedIndex = selected;
        }

        public void OnMRCSizeChanged(object sender, EventArgs e)
        {
            // The group box ends 4 pixels below the MRC, and the user control takes the same
            // height.
            GroupBox1.Size = new Size(Width, MRC.Bottom + 4);
            Size = new Size(Width, GroupBox1.Height);
        }

        public void SetData(Geschaeftsfelder SGF, Erfolgspotential ep)
        {
            SetSGF(SGF);
            // This reverses the mapping in GetData, so a stored weight of 2 selects dropdown index
            // 1.
            gewicht.SelectedIndex = ep.GetWichtung(identifier) - 1;
            if (perSGF)
            {
                for (var i = 0; i < SGF.Length; i++) MRC.set_check(i, ep.GetOption(identifier, SGF[i].index));
                return;
            }

            MRC.set_check(0, ep.GetOption(identifier, 0));
        }

        protected void SetSGF(Geschaeftsfelder SGF)
        {

            // An unchanged list keeps the current MRC options and skips a rebuild.
            if (feld.Equals(SGF)) return;
            feld.Assign(SGF);
            if (!perSGF)
            {
                // Without per-list answers, the control shows a single translated option.
                MRC.Options = new[]
                {
                    Evdavik.Services._CentralServices.Translator(Central.Instance)["VC.Unternehmen"]
                };
                return;
            }

            MRC.Options = feld.MRCOptions();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null) components.Dispose();

            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new Container();
            AutoScaleMode = AutoScaleMode.Font;
            this.GroupBox1 = new System.Windows.Forms.GroupBox();
            this.FrageText = new System.Windows.Forms.Label();
            this.MRC = new norlebex.GFAnalyse.MultiRadioControl();
            this.gewicht = new System.Windows.Forms.ComboBox();
            this.Frage = new System.Windows.Forms.Label();
            this.Titel = new System.Windows.Forms.Label();
            this.GroupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // GroupBox1
            // 
            this.GroupBox1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            this.GroupBox1.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(205)))), ((int)(((byte)(245)))), ((int)(((byte)(235)))));
            this.GroupBox1.Controls.Add(this.FrageText);
            this.GroupBox1.Controls.Add(this.MRC);
            this.GroupBox1.Controls.Add(this.gewicht);
            this.GroupBox1.Controls.Add(this.Frage);
            this.GroupBox1.Controls.Add(this.Titel);
            this.GroupBox1.Location = new System.Drawing.Point(0, 2);
            this.GroupBox1.Name = "GroupBox1";
            this.GroupBox1.Size = new System.Drawing.Size(396, 238);
            this.GroupBox1.TabIndex = 0;
            this.GroupBox1.TabStop = false;
            // 
            // FrageText
            // 
            this.FrageText.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.FrageText.BackColor = System.Drawing.Color.Transparent;
            this.FrageText.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(25)))), ((int)(((byte)(64)))));
            this.FrageText.Location = new System.Drawing.Point(14, 42);
            this.FrageText.Name = "FrageText";
            this.FrageText.Size = new System.Drawing.Size(369, 32);
            this.FrageText.TabIndex = 5;
            this.FrageText.Text = "FrageText";
            // 
            // MRC
            // 
            this.MRC.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.MRC.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(233)))), ((int)(((byte)(251)))), ((int)(((byte)(246)))));
            this.MRC.Location = new System.Drawing.Point(14, 80);
            this.MRC.Name = "MRC";
            this.MRC.Size = new System.Drawing.Size(368, 150);
            this.MRC.TabIndex = 4;
            // 
            // gewicht
            // 
            this.gewicht.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.gewicht.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.gewicht.Items.AddRange(new object[] {
            "unwichtig",
            "wichtig",
            "sehr wichtig"});
            this.gewicht.Location = new System.Drawing.Point(296, 12);
            this.gewicht.Name = "gewicht";
            this.gewicht.Size = new System.Drawing.Size(89, 21);
            this.gewicht.TabIndex = 3;
            // 
            // Frage
            // 
            this.Frage.BackColor = System.Drawing.Color.Transparent;
            this.Frage.Font = new System.Drawing.Font("Arial", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Frage.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(25)))), ((int)(((byte)(64)))));
            this.Frage.Location = new System.Drawing.Point(8, 10);
            this.Frage.Name = "Frage";
            this.Frage.Size = new System.Drawing.Size(31, 27);
            this.Frage.TabIndex = 2;
            this.Frage.Text = "L";
            this.Frage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Titel
            // 
            this.Titel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.Titel.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(185)))), ((int)(((byte)(233)))), ((int)(((byte)(220)))));
            this.Titel.Font = new System.Drawing.Font("Arial", 9F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Titel.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(25)))), ((int)(((byte)(64)))));
            this.Titel.Location = new System.Drawing.Point(43, 9);
            this.Titel.Name = "Titel";
            this.Titel.Size = new System.Drawing.Size(246, 28);
            this.Titel.TabIndex = 0;
            this.Titel.Text = "Titel";
            this.Titel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // EPFrage
            // 
            this.BackColor = System.Drawing.Color.FromArgb(((int)(((byte)(235)))), ((int)(((byte)(235)))), ((int)(((byte)(237)))));
            this.Controls.Add(this.GroupBox1);
            this.Name = "EPFrage";
            this.Size = new System.Drawing.Size(396, 240);
            this.GroupBox1.ResumeLayout(false);
            this.ResumeLayout(false);
        }

        internal Label Frage { get; set; }
        internal Label FrageText { get; set; }
        internal ComboBox gewicht { get; set; }
        internal GroupBox GroupBox1 { get; set; }
        internal MultiRadioControl MRC { get; set; }

        internal Label Titel { get; set; }

        private class MyFeld
        {
            private MyFrage[] Fragen;
            private readonly MyItem[] Items;
            public MyFeld(Frage bf)
            {
                Items = bf.Options.Select(f => new MyItem
                {
                    text = f.Text
                }).ToArray();
            }

            public void Assign(Geschaeftsfelder SGF)
            {
                Fragen = SGF._items.Select(s => new MyFrage
                {
                    text = s.lang,
                    index = s.index
                }).ToArray();
            }

            /// <summary>
            /// Entries are compared by position, on index and on text, so the same fields in a
            /// different order count as a change.
            /// </summary>
            public bool Equals(Geschaeftsfelder SGF)
            {
                if (Fragen == null)
                    return false;
                
                if  (Fragen.Length != SGF.Length) return false;
                var upperBound = SGF.Length - 1;
                for (var i = 0; i <= upperBound; i++)
                    if ((Fragen[i].index != SGF[i].index) | (Operators.CompareString(Fragen[i].text, SGF[i].lang, false) != 0))
                        return false;

                return true;
            }

            public string[] MRCItems()
            {
                return Items.Select(x => x.text).ToArray();
            }

            /// <summary>
            /// This needs a prior call to Assign, since Fragen is null until then. SetSGF only
            /// calls it after Assign.
            /// </summary>
            public string[] MRCOptions()
            {
                return Fragen.Select(x => x.text).ToArray();
            }

            private class MyFrage
            {
                public int index;
                public string text;
            }

            private class MyItem
            {
                public string text;
            }
        }
    }
}
