/*
 * Shows one rating question as a numbered, titled block whose MultiRadioControl has one answer row
 * per business field. The answer texts come from the question's Options at construction, and the
 * field rows come later from SetSGF, which rebuilds them only when the field list has changed.
 * GetData and SetData move each row's checked answer to and from a BranchenRating, keyed by field
 * index and question number. SetSGF has to run before them, because the row list is first assigned
 * there.
 */
using Evdavik.BaseCtrl;

using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;

using Microsoft.VisualBasic.CompilerServices;

namespace norlebex.GFAnalyse.forms
{
    public class BranchenFrage : System.Windows.Forms.UserControl
    {
        internal virtual System.Windows.Forms.Label Frage { get; [System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)] set; }

        internal virtual MultiRadioControl MRC { get; [System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)] set; }

        private readonly string nb;

        public string number
        {
            get { return nb; }
        }

        internal virtual System.Windows.Forms.Label Titel { get; [System.Diagnostics.DebuggerNonUserCode(), System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)] set; }

        private class MyFrage
        {
            public string text;
            public int index;
        }

        private class MyItem
        {
            public string text;
        }

        /// <summary>
        /// Holds the answer texts fixed at construction and the current field rows; row n of the
        /// control corresponds to Fragen[n].
        /// </summary>
        private class MyFeld
        {
            public MyFrage[] Fragen;
            public readonly MyItem[] Items;

            public MyFeld(norlebex.GFAnalyse.BranchenFrage bf)
            {
                Items = bf.Options.Select(f => new MyItem { text = f.Text }).ToArray();
            }

            public void Assign(Geschaeftsfelder SGF)
            {
                Fragen = SGF._items.Select(s => new MyFrage { text = s.lang, index = s.index }).ToArray();
            }

            /// <summary>
            /// Compares count, order, field index and name. A null Fragen counts as different, so
            /// the first SetSGF call always assigns.
            /// </summary>
            public bool Equals(Geschaeftsfelder SGF)
            {
                if (Fragen == null) return false;
                if (Fragen.Length != SGF.Length) return false;
                for (int n = 0; n < SGF.Length; n++)
                {
                    if (Fragen[n].index != SGF[n].index) return false;
                    if (Fragen[n].text != SGF[n].lang) return false;
                }
                return true;
            }

            public string[] MRCItems()
            {
                return Items.Select(x => x.text).ToArray();
            }

            public string[] MRCOptions()
            {
                return Fragen.Select(x => x.text).ToArray();
            }
        }

        private readonly MyFeld feld;

        /// <summary>
        /// Gibt den Wert zu der hier abgefragten Frage zurück
        /// </summary>
        public int GetValue(int sgf)
        {
            // Maps a field index to its row position and returns -1 when that field is not among
            // the rows.
            for (int n = 0; n < feld.Fragen.Length; n++)
                if (feld.Fragen[n].index == sgf)
                    return MRC.get_check(n);

            return -1;
        }

        /// <summary>
        /// Setzt den Wert für die angegebene Frage
        /// </summary>
        public void SetValue(int sgf, int Value)
        {
            // A field index that is not among the rows is ignored.
            for (int n = 0; n < feld.Fragen.Length; n++)
                if (feld.Fragen[n].index == sgf)
                {
                    MRC.set_check(n, Value);
                    return;
                }
        }

        public BranchenFrage(norlebex.GFAnalyse.BranchenFrage bf)
        {
            InitializeComponent();

            nb = bf.Nr;
            Dock = System.Windows.Forms.DockStyle.Top;
            Frage.Text = bf.Nr;
            Titel.Text = bf.Titel;

            feld = new MyFeld(bf);

            MRC.Items = feld.MRCItems();

            BaseControl.DisableDemo(this);

            Titel.BackColor = BaseColors.Background;
            MRC.BackColor = BaseColors.LightestBackground;
        }

        public void GetData(ref BranchenRating b)
        {
            // Each row's checked answer is stored under its field index and this question's
            // number.
            for (int n = 0; n < feld.Fragen.Length; n++)
                b.SetOption(feld.Fragen[n].index, number, MRC.get_check(n));
        }

        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            Frage = new System.Windows.Forms.Label();
            Titel = new System.Windows.Forms.Label();
            MRC = new MultiRadioControl();
            SuspendLayout();
            Frage.BackColor = System.Drawing.Color.Transparent;
            Frage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            Frage.Font = new System.Drawing.Font("Arial", 9.0f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(0));
            Frage.ForeColor = System.Drawing.Color.FromArgb(0, 25, 64);
            Frage.Location = new System.Drawing.Point(5, 0);
            Frage.Name = "Frage";
            Frage.Size = new System.Drawing.Size(31, 18);
            Frage.TabIndex = 20;
            Frage.Text = "Label3";
            Titel.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            Titel.BackColor = System.Drawing.Color.FromArgb(247, 232, 213);
            Titel.Font = new System.Drawing.Font("Arial", 9.0f, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, Conversions.ToByte(0));
            Titel.ForeColor = System.Drawing.Color.FromArgb(0, 25, 64);
            Titel.Location = new System.Drawing.Point(38, 0);
            Titel.Name = "Titel";
            Titel.Size = new System.Drawing.Size(308, 18);
            Titel.TabIndex = 19;
            Titel.Text = "Label1";
            Titel.UseMnemonic = false;
            MRC.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left | System.Windows.Forms.AnchorStyles.Right;
            MRC.BackColor = System.Drawing.Color.FromArgb(233, 251, 246);
            MRC.ForeColor = System.Drawing.Color.FromArgb(0, 25, 64);
            MRC.Location = new System.Drawing.Point(8, 24);
            MRC.Name = "MRC";
            MRC.Size = new System.Drawing.Size(336, 208);
            MRC.TabIndex = 22;
            BackColor = System.Drawing.Color.FromArgb(235, 235, 237);
            Controls.AddRange(new System.Windows.Forms.Control[] { MRC, Frage, Titel });
            Name = "BranchenFrage";
            Size = new System.Drawing.Size(352, 240);
            ResumeLayout(false);
        }

        public void SetData(BranchenRating b)
        {
            for (int n = 0; n < feld.Fragen.Length; n++)
                MRC.set_check(n, b.GetOption(feld.Fragen[n].index, number));
        }

        /// <summary>
        /// Setzt die zu stellenden Fragen
        /// </summary>
        public void SetSGF(Geschaeftsfelder SGF)
        {
            // Rebuilding only on a change keeps the current checks when the same field list is set
            // again.
            if (!feld.Equals(SGF))
            {
                feld.Assign(SGF);
                MRC.Options = feld.MRCOptions();
                // Sets the block's height to the control's bottom edge plus 4 px; the checked
                // addition throws OverflowException on overflow.
                Size = new System.Drawing.Size(Width, checked(MRC.Bottom + 4));
            }
        }
    }
}
