/*
 * Lays out one clickable header button per category in two columns inside a scrollable control,
 * and lists each matching policy under its header as a dash and a wrapped text label. Each SetData
 * call rebuilds the whole layout from scratch and keeps only the designer-made picture box.
 * Clicking a header raises KategorieClick with the int held in that button's data.
 */
using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;

using teldarel.data;
using Evdavik.BaseCtrl;

namespace norlebex.Risiken.Versicherung
{
    public class FormVersicherungen : BaseControl
    {
        public delegate void KategorieClickEventHandler(int kategorie);
        public event KategorieClickEventHandler KategorieClick;

        public FormVersicherungen()
        {
            // This call is required by the Windows Form Designer.
            InitializeComponent();
        }

        /// <summary>
        /// The column pitch and left indent are in pixels: category s goes to column s % 2, so s =
        /// 3 lands at x = 150 + 250 plus the horizontal scroll offset.
        /// </summary>
        const int colwidth = 250;
        const int indent = 150;

        /// <summary>
        /// The sender must be a FlatButton whose data holds a boxed int (the category's place, see
        /// SetData); anything else throws InvalidCastException.
        /// </summary>
        public void OnKategorieClick(object sender, EventArgs e)
        {
            if (KategorieClick != null) KategorieClick((int)((FlatButton)sender).data);
        }
        
        public void SetData(Versicherungen value)
        {
            this.LockPaint = true;
            // The loop runs backwards because disposing a control removes it from Controls, which
            // shifts later indices. Clear then also drops PictureBox1, which is added again at the
            // end.
            for (int i = Controls.Count - 1; i >= 0; i--) if (Controls[i] != PictureBox1) Controls[i].Dispose();
            Controls.Clear();

            versicherungskategorien kategorien = VersicherungExtension.versicherungskategorien;

            Graphics g = this.CreateGraphics();
            Font font = new Font("Verdana", 8.5f, FontStyle.Regular);

            // AutoScrollPosition is zero or negative while scrolled, so positions count from the
            // current view; scrolled down 100 px, the first row starts at y = -80.
            int ypos = 20 + this.AutoScrollPosition.Y;
            int maxheight = 0;

            int columns = 2;
            for (int s = 0; s < kategorien.items.Length; s++)
            {
                FlatButton headerbutton = new FlatButton(kategorien.items[s].name, s, indent + AutoScrollPosition.X + colwidth * (s % columns), ypos, 230, 36, s);
                headerbutton.Click += new EventHandler(OnKategorieClick);
                this.Controls.Add(headerbutton);

                // Starts at the header's bottom and moves down to the bottom of each policy label
                // placed beneath it.
                int polizzenbottom = headerbutton.Bottom;

                // If value.items is null, the headers still appear but no policies are listed
                // under them.
                if (value.items != null)
                foreach (teldarel.data.Versicherung item in value.items)
                    if (item.kategorie == kategorien.items[s].index)
                    {
                        Label bullet = new Label()
                        {
                            BackColor = Color.Transparent,
                            ForeColor = Color.DarkBlue,
                            Text = "-"
                        };

                        bullet.Size = new Size(10, 12);

                        bullet.Location = new Point(headerbutton.Location.X, polizzenbottom + 4);

                        bullet.UseMnemonic = false;
                        this.Controls.Add(bullet);


                        // The text is measured wrapped at 220 px wide and at most 200 px high. The
                        // label takes that size and sits 10 px right of its dash bullet, at the
                        // same top.
                        SizeF sf = g.MeasureString(item.police, font, new SizeF(220, 200));

                        Label policelabel = new Label()
                        {
                            BackColor = Color.Transparent,
                            ForeColor = Color.DarkBlue,
                            Text = item.police,
                            Size = sf.ToSize(),
                            Location = new Point(headerbutton.Location.X + 10, polizzenbottom + 4),
                            UseMnemonic = false
                        };

                        polizzenbottom = policelabel.Bottom;

                        this.Controls.Add(policelabel);
                    }

                // The row height is the lower of the two column bottoms. After the right column,
                // for example with bottoms 300 and 420, the next row starts at 435. With an odd
                // number of categories, the last one stands alone in its row.
                maxheight = Math.Max(maxheight, polizzenbottom);

                if (s % columns == columns - 1)
                {
                    ypos = maxheight + 15;
                    maxheight = 0;
                }
            }

            // The Graphics and Font are needed only for measuring, so they are released once
            // layout is done.
            g.Dispose();
            font.Dispose();

            // Added after all generated controls, so it sits behind them in the z-order.
            this.Controls.Add(PictureBox1);

            this.LockPaint = false;
        }

        #region Vom Komponenten-Designer generierter Code

        /// <summary> 
        /// Erforderliche Designervariable.
        /// </summary>
        private IContainer components = null;

        /// <summary> 
        /// Verwendete Ressourcen bereinigen.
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
        /// Erforderliche Methode für die Designerunterstützung. 
        /// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormVersicherungen));
            this.PictureBox1 = new System.Windows.Forms.PictureBox();
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).BeginInit();
            this.SuspendLayout();
            // 
            // PictureBox1
            // 
            this.PictureBox1.BackColor = System.Drawing.Color.Transparent;
            this.PictureBox1.Image = ((System.Drawing.Image)(resources.GetObject("PictureBox1.Image")));
            this.PictureBox1.Location = new System.Drawing.Point(0, 0);
            this.PictureBox1.Name = "PictureBox1";
            this.PictureBox1.Size = new System.Drawing.Size(223, 702);
            this.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize;
            this.PictureBox1.TabIndex = 2;
            this.PictureBox1.TabStop = false;
            // 
            // FormVersicherungen
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoScroll = true;
            this.Controls.Add(this.PictureBox1);
            this.Name = "FormVersicherungen";
            this.Size = new System.Drawing.Size(322, 306);
            ((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion

        internal PictureBox PictureBox1;

    }
}
