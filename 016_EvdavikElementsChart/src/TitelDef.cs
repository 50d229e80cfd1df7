/*
 * Holds a chart title's text and font, raising TextChanged or FontChanged whenever either is set,
 * and draws the text centered inside the area's padding. render sets the area's size from the
 * measured text, either wrapped at a given width or kept on one line.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Drawing;
using System.Drawing.Printing;
using System.Security;
using System.Security.Permissions;
using System.Windows.Forms;
namespace Evdavik.Elements.Chart
{
        [TypeConverter(typeof(TitelDefConverter))]
        public class TitelDef : ChartArea
        {
            protected string m_Text;
            Font f;


            public delegate void FontChangedEventHandler(object sender);
            public event FontChangedEventHandler FontChanged;
            public delegate void TextChangedEventHandler(object sender);
            public event TextChangedEventHandler TextChanged;


            public TitelDef()
            {

                // The default title is 12 point Arial with 2 units of padding on each side; the
                // other constructor sets no padding.
                f = new Font("Arial", 12, FontStyle.Regular);
                Padding = new Margins(2, 2, 2, 2);
            }


            public TitelDef(string text, Font F)
            {
                f = F;
                // Set through the property, so TextChanged is raised, though no handler can be
                // attached yet.
                Text = text;
            }

            public Font Font
            {
                get
                {
                    return f;
                }
                set
                {
                    f = value;
                    if (FontChanged != null)
                        FontChanged(this);
                }
            }


            public string Text
            {
                get
                {
                    return m_Text;
                }
                set
                {
                    m_Text = value;
                    if (TextChanged != null)
                        TextChanged(this);
                }
            }



            protected override void Draw(Graphics g)
            {
                // Layout rectangle in the area's own coordinates, inset by the padding on all four
                // sides.
                RectangleF r = new RectangleF(Padding.Left, Padding.Top, width - Padding.Left - Padding.Right, height - Padding.Top - Padding.Bottom);

                using (StringFormat sf = new StringFormat())
                {
                    sf.Alignment = StringAlignment.Center;
                    g.DrawString(Text, Font, Brushes.Black, r, sf);
                }
            }
            /// <summary>
            /// Größe des Titels berechnen
            /// </summary>
            public void render(Graphics g, float forcedwidth,bool nobreak=false)
            {

                SizeF s;
                if (nobreak)
                {
                     s = g.MeasureString(Text, Font);
                    // Without wrapping the given width is ignored: the area keeps its current
                    // width unless the single-line text plus horizontal padding needs more.
                    forcedwidth = (float)Math.Max( width,Math.Ceiling(s.Width)+Padding.Left+ Padding.Right);
                }
                else
                s = g.MeasureString(Text, Font, new SizeF(forcedwidth - Padding.Left - Padding.Right, int.MaxValue));
                // Example: wrapped at 200 with padding 2, the text is measured in 196 units of
                // width with no height limit; a measured height of 18.3 gives a size of 200 by 23.
                size = new SizeF(forcedwidth, (float)Math.Ceiling(s.Height) + Padding.Top + Padding.Bottom);
            }
        }
    }
