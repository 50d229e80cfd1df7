using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace teldarel.data
{
    /// <summary>
    /// One event of the loss history: when, what, gross and net loss, the risk (id) and the
    /// insurance (vid) it belongs to, and the claim details.
    /// </summary>
    [Serializable]
    public class Schadensereignis
    {
        public DateTime Datum { get; set; } = DateTime.Today;
        public DateTime Enddatum { get; set; } = DateTime.Today;
        public string Schadensnr { get; set; }
        public string Bezeichnung { get; set; }
        public string Beschreibung { get; set; }
        public string Ursache { get; set; }
        public string Ort { get; set; }
        public double Brutto { get; set; }
        public double Netto { get; set; }
        /// <summary>Id of the risk; empty for none.</summary>
        public string Risiko { get; set; } = "";
        /// <summary>vid of the insurance; 0 for none.</summary>
        public int Versicherung { get; set; }
        public bool Drittschaden { get; set; }
        public bool Closed { get; set; }
        public bool Erfahrung { get; set; }
        public string Experience { get; set; }
        public string Comment { get; set; }
        public string Attachments { get; set; }
    }
}

namespace norlebex.Risiken
{
    /// <summary>
    /// One row of a statistics table: a caption label and a number of value labels.
    /// </summary>
    public class Kennzahl
    {
        public Kennzahl(string key, string label, int values, Font font)
        {
            Key = key;
            Label = new Label { Text = label, AutoSize = true, Font = font };
            Values = Enumerable.Range(0, values).Select(i => new Label { AutoSize = true, Font = font, TextAlign = ContentAlignment.MiddleRight, Anchor = AnchorStyles.Right }).ToArray();
        }

        public string Key { get; }
        public Label Label { get; }
        public Label[] Values { get; }
    }

    /// <summary>The rows of a statistics table, in the order they are shown.</summary>
    public class Kennzahlen : List<Kennzahl>
    {
        /// <summary>Sets the text of value column index of the row with this key.</summary>
        public void SetValuetext(string key, int index, string text)
        {
            var k = this.FirstOrDefault(x => x.Key == key);
            if (k != null && index >= 0 && index < k.Values.Length) k.Values[index].Text = text;
        }

        /// <summary>All labels row by row (caption, then the values), for a table with one column more than values.</summary>
        public Control[] ControlCollection() => this.SelectMany(k => new Control[] { k.Label }.Concat(k.Values)).ToArray();
    }
}
