/*
 * Builds a scrollable panel with one block per child node of a tree node. Each block has a button
 * that selects that child in its tree view, and one line per business field. A line shows either
 * an editable option panel or a read-only result with a reset button, followed by the field's
 * name. SetData stores the field list and the rating, discards the old controls and calls
 * CreateLine once per child, passing down a shared vertical position. GetData copies edited
 * options back into a rating, and a reset click saves the edits, clears one stored option and
 * rebuilds everything through SetData.
 */
using Evdavik.BaseCtrl;
using Evdavik.Nodes;

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace norlebex.GFAnalyse.Forms
{
    public class BrancheNavigator : BaseControl
    {
        /// <summary>
        /// Ties an input created for one line to the child-node index and the business-field index
        /// it stands for; reset buttons carry one in their Tag with no input.
        /// </summary>
        protected class ButtonAndText
        {
            public readonly int index;
            public readonly int sgf;
            public readonly RadioPanel input;

            public ButtonAndText(RadioPanel input, int index, int sgf)
            {
                this.index = index;
                this.input = input;
                this.sgf = sgf;
            }
        }

        /// <summary>
        /// Only the editable option panels are registered here, and GetData walks this list; it is
        /// replaced with a new list on every SetData.
        /// </summary>
        protected List<ButtonAndText> lines = new List<ButtonAndText>();
        protected TreeNode basenode;
        /// <summary>
        /// m_sgf and m_branchen keep the last SetData arguments so that a reset click can rebuild
        /// with them.
        /// </summary>
        protected Geschaeftsfelder m_sgf;
        protected BranchenRating m_branchen;
        private System.ComponentModel.IContainer components;

        public BrancheNavigator(TreeNode node, int icon = -1)
        {
            basenode = node;

            DisableDemo(this);
        }

        /// <summary>
        /// The button's data is the child TreeNode handed to it in CreateLine, and selecting it in
        /// its own TreeView moves the navigation there.
        /// </summary>
        private void ButtonClick(object sender, EventArgs e)
        {
            ((TreeNode)((DataButton<object>)sender).data).TreeView.SelectedNode = (TreeNode)((DataButton<object>)sender).data;
        }

        public void CreateLine(int index, Geschaeftsfelder sgf, ref int toppos, BranchenRating br)
        {
            // Block height grows by 26 px per field with a 40 px minimum. For example, 3 fields
            // give 78, and the 36 px button is placed at toppos + 21, so it sits centred.
            int dy = Math.Max(40, sgf.Length * 26);

            FlatButton cb = new FlatButton(((FormNode)basenode.Nodes[index]).buttontext, basenode.Nodes[index], 30, (int)Math.Round(toppos + (dy - 36) / 2.0), 200, 36, index);
            cb.Click += ButtonClick;
            Controls.Add(cb);

            Label t = new Label();
            BranchenAttraktivitaet bav = katalog.Branchenattraktivitaet;
            for (int n = 0; n < sgf.Length; n++)
            {
                SGF a = sgf[n];
                float res = br.WertungGruppeSGF(index, bav, a);
                sgf[n] = a;
                // A NaN rating means no computed value exists, so the user picks the option; any
                // other value is shown read-only next to a reset button.
                if (float.IsNaN(res))
                {
                    var rp = new RadioPanel()
                    {
                        Location = new Point(250, toppos + 4 + n * 26),
                        Size = new Size(162, 18),
                        BackColor = Color.Silver,
                        ForeColor = Color.Black
                    };
                    rp.ReverseColors();
                    // Preselects the option stored for this node index and field index.
                    rp.check = br.GetGroupOption(index, sgf[n].index);
                    Controls.Add(rp);
                    lines.Add(new ButtonAndText(rp, index, sgf[n].index));
                }
                else
                {
                    var pb = new norlebex.Forms.DisplayPanel()
                    {
                        Location = new Point(250, toppos + 4 + n * 26),
                        Size = new Size(116, 18),
                        BackColor = Color.Silver,
                    };
                    pb.ReverseColors();
                    pb.position = katalog.Branchenattraktivitaet.gruppen[index].ResultToOption(res);
                    Controls.Add(pb);

                    Button reset = new Button()
                    {
                        Size = new Size(16, 16),
                        Location = new Point(370, toppos + 4 + n * 26),
                        Text = "R",
                        Font = new Font("Arial", 6),
                        Tag = new ButtonAndText(null, index, sgf[n].index)
                    };
                    reset.Click += this.ResetButtonClick;
                    Controls.Add(reset);
                }

                t = new Label()
                {
                    BackColor = Color.Transparent,
                    Location = new Point(450, toppos + 4 + n * 26),
                    Size = new Size(116, 18),
                    Text = sgf[n].lang
                };
                Controls.Add(t);
            }

            // Advances the shared position so the next CreateLine call starts below this block.
            toppos += dy;
        }

        /// <summary>
        /// Daten übernehmen
        /// </summary>
        public void GetData(BranchenRating branchen)
        {
            // Only visible panels are read, and each choice is stored under its node index and
            // field index.
            foreach (ButtonAndText baf in lines)
                if (baf.input.Visible)
                    branchen.SetGroupOption(baf.index, baf.sgf, baf.input.check);
        }

        private void ResetButtonClick(object sender, EventArgs e)
        {
            // Edits are saved first because SetData rebuilds every control from m_branchen and
            // would otherwise drop choices not yet written back.
            GetData(m_branchen);
            m_branchen.ClearGroupOption(katalog.Branchenattraktivitaet,
                ((ButtonAndText)((Button)sender).Tag).index,
                ((ButtonAndText)((Button)sender).Tag).sgf);
            SetData(m_sgf, m_branchen);
        }

        public void SetData(Geschaeftsfelder sgf, BranchenRating branchen)
        {
            m_sgf = sgf;
            m_branchen = branchen;
            SuspendLayout();
            // The old controls are copied out before clearing. Once a handle exists, their
            // disposal is posted for later, so a reset button whose Click started this rebuild is
            // not disposed while its handler still runs.
            Control[] old = Controls.Cast<Control>().ToArray();
            Controls.Clear();
            if (IsHandleCreated)
                BeginInvoke(new Action(() => DisposeControls(old)));
            else
                DisposeControls(old);
            lines = new List<ButtonAndText>();

            // Each block adds its height plus a 10 px gap. For example, two children with three
            // fields each end at 10 + 88 + 88 = 186, which becomes the scroll height.
            int toppos = 10;
            for (int n = 0; n < basenode.Nodes.Count; n++)
            {
                CreateLine(n, sgf, ref toppos, branchen);
                toppos += 10;
            }

            AutoScrollMinSize = new Size(490, toppos);
            ResumeLayout();
            DisableDemo();
        }

        private static void DisposeControls(Control[] old)
        {
            foreach (Control c in old)
            {
                // Only reset buttons carry a ButtonAndText tag, and each one got its own Font in
                // CreateLine, so that font is disposed together with its button.
                Font f = c.Tag is ButtonAndText ? c.Font : null;
                c.Dispose();
                if (f != null)
                    f.Dispose();
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
                components.Dispose();
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            AutoScroll = true;
            Name = "BrancheNavigator";
        }
    }
}
