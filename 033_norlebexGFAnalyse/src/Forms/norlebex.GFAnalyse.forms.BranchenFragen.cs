/*
 * Stacks one question block for each question of a rating group that carries weight, and forwards
 * GetData, SetData and SetSGF to every block it holds.
 */
using System.ComponentModel;
using System.Drawing;
using System.Linq;

using Evdavik.BaseCtrl;

namespace norlebex.GFAnalyse.forms
{
    public class BranchenFragen : BaseControl
    {
        /// <summary>
        /// Passes no group, so no question blocks are created.
        /// </summary>
        public BranchenFragen(System.ComponentModel.IContainer Container) : this(null, null)
        {
            Container.Add(this);
        }

        public BranchenFragen(BranchenRating bf, BranchenGruppe rk)
        {
            InitializeComponent();
            if (rk != null)
            {
                int tc = 0;
                // Questions are visited from last to first, and TabIndex is numbered in that same
                // visiting order.
                for (int n = rk.Fragen.Length - 1; n >= 0; n += -1)
                {
                    norlebex.GFAnalyse.BranchenFrage f = rk.Fragen[n];
                    int x = bf.Gewicht(f.Nr);
                    // A positive weight from the rating includes the question. A negative one
                    // includes it only if it has a title and a positive default weight, and zero
                    // excludes it.
                    if (x > 0 || (x < 0 && f.Titel != string.Empty && f.Gewicht > 0))
                        Controls.Add(new BranchenFrage(f) { TabIndex = tc++ });
                }
            }
        }

        public void GetData(ref BranchenRating b)
        {
            // Cast expects every child control to be a BranchenFrage.
            foreach (BranchenFrage f in Controls.Cast<BranchenFrage>())
                f.GetData(ref b);
        }

        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            AutoScroll = true;
            AutoScrollMinSize = new System.Drawing.Size(450, 0);
            Name = "BranchenFragen";
            Size = new System.Drawing.Size(488, 102);
        }

        public void SetData(ref BranchenRating b)
        {
            foreach (BranchenFrage f in Controls.Cast<BranchenFrage>())
                f.SetData(b);
        }

        public void SetSGF(Geschaeftsfelder SGF)
        {
            foreach (BranchenFrage f in Controls.Cast<BranchenFrage>())
                f.SetSGF(SGF);
        }
    }
}
