using System;
using System.Drawing;
using System.Windows.Forms;
using System.Xml.Serialization;
using Evdavik.BasicApp;
using Evdavik.Services;
using teldarel.data;

namespace teldarel.rating
{
    /// <summary>
    /// Stretch ("Dehnung") of the four part ratings (document member "TELDAREL.RTuning"):
    /// offset[area] = { offset visual, stretch visual, offset computed, stretch computed }, areas
    /// in the order of <see cref="RatingType"/> (the columns of FormDehnung).
    /// </summary>
    public class RatingTuning
    {
        public enum RatingType { bank = 0, branche = 1, EP = 2, finanzen = 3 }

        [XmlArray("offset"), XmlArrayItem("area")]
        public float[][] offset { get; set; } =
        {
            new float[] { 0, 1, 0, 1 }, new float[] { 0, 1, 0, 1 },
            new float[] { 0, 1, 0, 1 }, new float[] { 0, 1, 0, 1 },
        };

        /// <summary>Stretches a 1..5 rating around 1 and shifts it; the result stays in 1..5.</summary>
        static float Scale(float value, float off, float dehnung)
        {
            if (float.IsNaN(value)) return value;
            return Math.Min(5f, Math.Max(1f, 1f + (value - 1f) * dehnung + off));
        }

        /// <summary>Rating as drawn (visual stretch).</summary>
        public float ScaleVisuell15(RatingType type, float value)
        {
            var o = offset[(int)type];
            return Scale(value, o[0], o[1]);
        }

        /// <summary>Rating as computed (computational stretch).</summary>
        public float ScaleRechnerisch15(RatingType type, float value)
        {
            var o = offset[(int)type];
            return Scale(value, o[2], o[3]);
        }
    }

    /// <summary>
    /// Options page "Gesamtrating": the weights of the four part ratings (or of the parts given) for the
    /// internal (ZPI) and external (ZPE) future potential; written back on OK/Apply.
    /// </summary>
    public class RatingPage : UserControl
    {
        static readonly string[] parts = { "banken", "branchen", "erfolgspotentiale", "finanzen" };
        static readonly string[] partlabels = { "Rating.Bankenrating", "Rating.Branchenrating", "Rating.Erfolgspotentiale", "Rating.Finanzrating" };
        readonly string[] keys;
        readonly Zukunftspotential m_zpi, m_zpe;
        readonly NumericUpDown[,] m_boxes;

        public RatingPage(FormOptions form, Zukunftspotential zpi, Zukunftspotential zpe) : this(form, zpi, zpe, parts, partlabels) { }

        /// <summary>The weights under keys, each shown with its label (a text's key or the text); a column without its weights is disabled.</summary>
        public RatingPage(FormOptions form, Zukunftspotential zpi, Zukunftspotential zpe, string[] keys, string[] labels)
        {
            this.keys = keys;
            m_boxes = new NumericUpDown[keys.Length, 2];
            m_zpi = zpi;
            m_zpe = zpe;
            var loc = _CentralServices.Translator(Evdavik.Central.Instance);
            var tl = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 3, RowCount = keys.Length + 1, AutoSize = true };
            tl.Controls.Add(new Label { Text = loc["Rating.Intern"], AutoSize = true }, 1, 0);
            tl.Controls.Add(new Label { Text = loc["Rating.Extern"], AutoSize = true }, 2, 0);
            for (int i = 0; i < keys.Length; i++)
            {
                tl.Controls.Add(new Label { Text = loc[labels[i]], AutoSize = true }, 0, i + 1);
                var zp = new[] { zpi, zpe };
                for (int c = 0; c < 2; c++)
                {
                    double v = zp[c] == null ? double.NaN : zp[c][keys[i]];
                    var box = new NumericUpDown { Minimum = 0, Maximum = 100, DecimalPlaces = 1, Enabled = zp[c] != null };
                    box.Value = double.IsNaN(v) ? 0 : (decimal)Math.Min(100, Math.Max(0, v * 100));
                    m_boxes[i, c] = box;
                    tl.Controls.Add(box, c + 1, i + 1);
                }
            }
            Controls.Add(tl);
            if (form != null)
                form.ApplyClicked += OnApply;
        }

        /// <summary>Writes the weights (percent on screen, fractions in the document).</summary>
        public void OnApply(bool bOK)
        {
            var zp = new[] { m_zpi, m_zpe };
            for (int i = 0; i < keys.Length; i++)
                for (int c = 0; c < 2; c++)
                    if (zp[c] != null)
                        zp[c][keys[i]] = (double)m_boxes[i, c].Value / 100;
        }
    }
}
