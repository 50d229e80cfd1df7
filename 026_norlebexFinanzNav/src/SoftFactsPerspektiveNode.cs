/*
 * Shows one soft-facts perspective as a tree node whose form has a clickable tab strip, and moves
 * answers between that form and the soft-facts data. control() builds the form lazily on first
 * call and caches it. It replaces the form's header with one label per perspective in sf. Clicking
 * a label selects the sibling node with the same title. ToForm and FromForm work on the
 * FormFrageGruppe controls of that cached form, so control() must run before either of them.
 */
using System;
using System.Collections.Generic;
using Evdavik.Documents;
using System.Windows.Forms;
using norlebex.FinanzNav.definition;
using Evdavik.Nodes;

namespace norlebex.FinanzNav
{
    public class SoftFactsPerspektiveNode : FormNode
    {
        public FormPerspektive form { get; set; }
        string nr;
        norlebex.FinanzNav.definition.Perspektive p;
        norlebex.FinanzNav.definition.SoftFacts sf;
        SoftFacts sfdata;
        public SoftFactsPerspektiveNode(SoftFacts sfdata,  definition.SoftFacts sf, definition.Perspektive p)
        {
            this.Text = p.title;
            this.sfdata = sfdata;
            nr = p.nr;
            this.sf = sf;
            this.p = p;
        }

        /// <summary>
        /// Matches the clicked label's text against the titles of sibling nodes and selects the
        /// first match, so perspectives with duplicate titles always lead to the earlier node.
        /// </summary>
        void clickhandler(object sender, EventArgs e)
        {
            Label l = (Label)sender;
            foreach (Object o in this.Parent.Nodes)
            {
                if (o is SoftFactsPerspektiveNode && ((SoftFactsPerspektiveNode)o).Text == l.Text)
                {
                    this.TreeView.SelectedNode = o as SoftFactsPerspektiveNode;
                    break;
                }
            }
        }
        public override Control control()
        {
            // The form is built only once; later calls return the same instance along with its
            // labels and handlers.
            if (form == null)
            {
                form = new FormPerspektive(p);
                m_transfer = new Evdavik.Transferer(form);

                // The header is taken out of the form, but its location, size, font and colours
                // still serve as the template for every tab label.
                form.Controls.Remove(form.Header);
                System.Drawing.Point tp = form.Header.Location;
                tp.X = 4;
                System.Drawing.Size tsize = form.Header.Size;
               
                 foreach( definition.Perspektive perspek in sf.perspektiven)
                 {
                    Label tl = new Label();
                    tl.UseMnemonic = false;
                    tl.Text = perspek.title;
                    tl.SetBounds(tp.X, tp.Y, tsize.Width, tsize.Height);
                    tl.Font = form.Header.Font;
                    tl.TextAlign = form.Header.TextAlign;
                    // This is a reference comparison, so p is highlighted only if it is the same
                    // object held in sf.perspektiven.
                    if (perspek == p)
                    {
                        tl.BackColor = System.Drawing.Color.SteelBlue;
                        tl.ForeColor = System.Drawing.Color.White;
                    }
                    else
                    {
                        tl.BackColor = form.Header.BackColor;
                        tl.ForeColor = form.Header.ForeColor;
                    }


                    form.Controls.Add(tl);
                    
                    // Labels are placed left to right with an 8 px gap; for three perspectives of
                    // width 100, X goes 4, 112, 220 and ends at 328.
                    tp.X +=tsize.Width+ 8;
                  
                    tl.Click+=new EventHandler(clickhandler);
                 }
                

                // The form's width becomes the X position after the last label, which covers the
                // whole tab strip.
                form.Width = tp.X;
              
                form.PerformLayout();
                form.Dock = DockStyle.Fill;
                form.AutoScroll = true;
            }

            return form;
        }
        public override void FromForm()
        {
            // Answers are written into the SoftFacts entry "RN.SoftFacts" of the document, keyed
            // by each question group's nr.
            SoftFacts o = (SoftFacts)m_document["RN.SoftFacts"];
            foreach (Object o2 in form.Controls)
            {
                if (o2 is FormFrageGruppe)
                {
                    FormFrageGruppe fg = ((FormFrageGruppe)o2);
                    o.AntwortGruppe(fg.nr).antworten = fg.antworten;
                }
            }
        }
        public override void ToForm()
        {
            // Answers are read from the sfdata instance passed to the constructor rather than from
            // the document entry that FromForm writes to.
            foreach (Object o2 in form.Controls)
            {
                if (o2 is FormFrageGruppe)
                    ((FormFrageGruppe)o2).antworten = sfdata.AntwortGruppe((o2 as FormFrageGruppe).nr).antworten;
            }
        }
    }
}
