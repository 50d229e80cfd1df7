/*
 * Radar chart of perspective ratings, with one spoke per perspective. It draws a green polygon for
 * the ratings, black and grey grid rings from axis, and each perspective's bar-chart label at the
 * end of its spoke. The constructor builds the labels from the definition, SetData fills ratings
 * and label values in the same order, and render computes radius, centre and label positions. Draw
 * paints from that layout, so render must run before Draw.
 */
using norlebex.Risiken;
using teldarel.data;
using teldarel.data.erfolgspotentiale;
using teldarel.data.erfolgspotentiale.definition;
using Evdavik;
using System;
using System.Drawing;
using System.Drawing.Drawing2D;
using Evdavik.Render;
using Evdavik.Documents;
using MRend = Evdavik.Render;

namespace norlebex.EP
{
    public class SpiderRenderInfo : Evdavik.Render.RenderInfo
    {
        /// <summary>
        /// Ratings are negated onto -5..-1: rating 5 lands at the centre and rating 1 on the outer
        /// ring. Major rings sit at -3 and -1, minor rings at -4 and -2.
        /// </summary>
        axis theaxis;
        /// <summary>
        /// Gap in pixels between a spoke end and its label; it is also added to the final bounds.
        /// </summary>
        const int c = 4;
        /// <summary>
        /// One rating per perspective, indexed like def.perspektiven.
        /// </summary>
        float[] data;
        HorzBarChart[] hlabels;
        HorzBarChart.RenderInfo[] labelsri;
        PointF center;
        float radius;
        /// <summary>
        /// End vector of each spoke relative to the centre, already scaled by radius.
        /// </summary>
        PointF[] radar;
        Rectangle bounds;
        bool mustfit;
        Quickcheck def;

        /// <summary>
        /// Measured from the origin, because render shifts bounds to non-negative coordinates.
        /// </summary>
        public override SizeF size => new SizeF(bounds.Right, bounds.Bottom);

        public SpiderRenderInfo(Quickcheck def, bool mustfit)
        {
            this.mustfit = mustfit;
            this.def = def ?? throw new ArgumentNullException("def");

            Selectable = true;
            
            hlabels = new HorzBarChart[def.perspektiven.Length];
            for (var i = 0; i < def.perspektiven.Length; i++)
            {
                hlabels[i] = new HorzBarChart(def.perspektiven[i].bezeichnung);
                var p = def.perspektiven[i];
                for (int j = 0; j < p.fragen.Length; j++)
                {
                    hlabels[i].adddata(p.fragen[j].titel, p.fragen[j].nr, float.NaN);
                }
            }
            padding.Bottom=20;  

            theaxis = new axis(-5, -1, 2, 1);

            data = new float[def.perspektiven.Length];
        }

        public override void Draw(Graphics g, int page, bool print)
        {
            g.SmoothingMode = SmoothingMode.AntiAlias;
            g.FillRectangle(System.Drawing.Brushes.White, 0, 0, size.Width, size.Height);

            PointF[] corners = new PointF[data.Length];
            int n;

            n = 0;

            // A NaN rating puts its corner at the centre. Rating 3 becomes -3 and scales to 0.5,
            // halfway along the spoke.
            for (var i = 0; i < data.Length; i++) 
                if (!float.IsNaN(data[i])) 
                    corners[i] = locate(i, theaxis.scalevalue(-data[i]));
                 else 
                    corners[i] = locate(i, theaxis.scalevalue(-5));
            using (var fill = new System.Drawing.SolidBrush(Color.LightGreen))
                g.FillPolygon(fill, corners);

            // mainstep in the loop condition both advances the ring and yields its position: 0.5,
            // then 1.
            for (float x = 0; (theaxis.mainstep(ref n, ref x));)
            {
                for (var i = 0; i < data.Length; i++) 
                    corners[i] = (locate(i,x));
                g.DrawPolygon(System.Drawing.Pens.Black, corners);
            }
            n = 0;
            // The minor rings come out at 0.25 and 0.75; positions on major rings are skipped.
            for (float x = 0; theaxis.minorstep(ref n, ref x);)
            {
                for (var i = 0; i < data.Length; i++) corners[i] = (locate(i, x));
                g.DrawPolygon(System.Drawing.Pens.Gray, corners);
            }
            // Spokes run from the centre to each ring end (scaled value 1).
            for (var i = 0; i < data.Length; i++) g.DrawLine(Pens.Black, center, locate(i, 1));

            for (int i = 0; i < hlabels.Length; i++)
            {
                hlabels[i].Draw(g, labelsri[i]);
            }
        }

        /// <summary>
        /// scaledvalue 0 is the centre and 1 is the spoke end, at full radius.
        /// </summary>
        internal PointF locate(int corner, float scaledvalue)
        {
            return new PointF()
            {
                X = center.X + radar[corner].X * scaledvalue,
                Y = center.Y + radar[corner].Y * scaledvalue
            };

        }


        /// <summary>
        /// Bounds, centre and every label's render info move together so the layout stays
        /// consistent.
        /// </summary>
        private void OffsetX(int x)
        {
            bounds.Offset(x, 0);
            center.X += x;
            foreach (var ri in labelsri) ri.Offset(x, 0);
        }

        private void OffsetY(int y)
        {
            bounds.Offset(0, y);
            center.Y += y;
            foreach (var ri in labelsri) ri.Offset(0, y);
        }

        public override void render(RenderLayoutArgs r)
        {
            var n = data.Length;
            labelsri = new HorzBarChart.RenderInfo[n];
            // Labels are rendered at width 70 before the radius is known, so their sizes can
            // constrain it.
            for (int i = 0; i < n; i++) labelsri[i] = hlabels[i].render(r.g, 70);

            // Starting radius: half the page width, or half the page height minus the top label's
            // height, whichever is smaller.
            radius = Math.Min(r.pagewidth / 2f, r.firstpageheight / 2f - labelsri[0].height);
            var dimension = new Size[n];
            float cos;
            for (int i = 0; i < n; i++)
            {
                // x is the fraction of a full turn. The angle π(2x − 0.5) starts at the top and
                // runs clockwise on screen, with y pointing down. dimension is subtracted from the
                // spoke end to get the label's top-left corner.
                float x = (float)i / n;
                // For corners above the centre (x < 0.25 or > 0.75), the label sits above the end
                // and reaches c below it. For corners below, the label starts c above the end. For
                // exactly horizontal corners, the label is centred vertically.
                if (x < 0.25 || x > 0.75)
                    dimension[i].Height = labelsri[i].height - SpiderRenderInfo.c;
                else if (x != 0.25 && x != 0.75)
                    dimension[i].Height = SpiderRenderInfo.c;
                else dimension[i].Height = (int)Math.Round(labelsri[i].height / 2.0);

                cos = (float)Math.Cos(Math.PI * (x * 2 - 0.5));

                // Top and bottom labels are centred horizontally. On the left, the label extends
                // leftward and the radius is capped so it stays inside half the page. The right
                // side mirrors this: with n = 4, page 600, label 120 and c 4, the corner at x =
                // 0.25 (cos 1) caps radius at 300 − 120 + 4 − 1 = 183.
                if (x == 0 || x == 0.5)
                    dimension[i].Width = (int)Math.Round(labelsri[i].width / 2.0);
                else if (x >= 0.5)
                {
                    dimension[i].Width = labelsri[i].width - SpiderRenderInfo.c;
                    radius = Math.Min(radius, ((r.pagewidth / 2f - labelsri[i].width + (SpiderRenderInfo.c)) / -cos));
                }
                else
                {
                    dimension[i].Width = SpiderRenderInfo.c;
                    radius = Math.Min(radius, ((r.pagewidth / 2f - labelsri[i].width + (SpiderRenderInfo.c) - 1) / cos));
                }
            }
            // With five spokes, corners 1 and 4 are nearly horizontal and are centred vertically,
            // while the two lower corners get a fixed offset of 20.
            if (n == 5)
            {
                dimension[1].Height = (int)Math.Round(labelsri[1].height / 2.0);
                dimension[4].Height = (int)Math.Round(labelsri[4].height / 2.0);
                dimension[2].Height = 20;
                dimension[3].Height = 20;
            }

            // When the chart need not fit the page, the radius is at least 100.
            if (!mustfit) radius = Math.Max(radius, 100);

            bool corrected = false;
            do
            {
                center.X = r.pagewidth / 2f;
                // The centre is pushed down by the top label's height so that label has room.
                center.Y = radius + labelsri[0].height;
                radar = new PointF[n];

                bounds = new Rectangle((int)Math.Round(center.X - radius),
                                       (int)Math.Round(center.Y - radius),
                                       (int)Math.Round(2 * radius), (int)Math.Round(2 * radius));

                for (var i = 0; i < n; i++)
                {
                    float g1 = (float)(Math.PI * (i * 2.0f / n - 0.5));
                    radar[i].X = (float)(Math.Cos(g1) * radius);
                    radar[i].Y = (float)(Math.Sin(g1) * radius);

                    // On the second pass the labels are rendered again, so the new offsets start
                    // from fresh render infos.
                    if (corrected) labelsri[i] = hlabels[i].render(r.g, 70);
                    var point = locate(i, 1);
                    labelsri[i].Offset((int)Math.Round(point.X - dimension[i].Width),
                                      (int)Math.Round(point.Y - dimension[i].Height));

                    bounds = Rectangle.Union(bounds, labelsri[i].bounds);
                }

                // There is at most one correction pass, because corrected only becomes true when
                // it was false. The radius shrinks by the overflow: bounds 900 high on an 800 page
                // reduce it by 100.
                corrected = bounds.Height > r.firstpageheight && mustfit && !corrected;
                // Subtracts the overflow beyond the page height.
                if (corrected) radius -= (bounds.Height - r.firstpageheight);
            } while (corrected);
                // Adds the c margin, then shifts everything so labels that stick out left or above
                // start at 0.
                bounds.Width +=  SpiderRenderInfo.c;
                bounds.Height += SpiderRenderInfo.c;

                if (bounds.Left<0) OffsetX(-bounds.Left);
                if (bounds.Top<0) OffsetY(-bounds.Top);
            
        }

        /// <summary>
        /// Must use the same definition as the constructor, because data and hlabels are indexed by
        /// its order. Each perspective is found by nr and rated with the document's weights.
        /// </summary>
        public void SetData(Erfolgspotential data)
        {
            for (var i = 0; i < def.perspektiven.Length; i++)
            {
                var label = hlabels[i];
                var perspektive = data.get_perspektive(def.perspektiven[i].nr);
                this.data[i] = perspektive.PerspektivenRating(def, data.EPGewichte);
                foreach (var a in perspektive.antworten) label.SetValue(a);
            }
        }
    }
}
