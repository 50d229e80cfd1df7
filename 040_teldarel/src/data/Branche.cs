/*
 * Holds the data classes of the industry rating questionnaire: general company data, the question
 * catalog with weights and answer options, a single answer, and size classes listing industry key
 * figures. The catalog and size classes carry XML serialization attributes for loading. Catalog
 * methods check question weights and convert between an option index and its numeric value.
 */
using System;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
// using Elements;
using Evdavik;
// using Evdavik.FC;

namespace teldarel.data
{
    /// <summary>
    /// General company details together with a size value and an industry index.
    /// </summary>
    public class Allgemeines
    {
        public string firma { get; set; }
        public string homepage { get; set; }
        public string email { get; set; }
        public string tel { get; set; }
        public string fax { get; set; }
        public string plz { get; set; }
        public string ort { get; set; }
        public string strasse { get; set; }
        public string land { get; set; }
        public int groesse { get; set; }
        public int branchenindex { get; set; }
        public string bemerkung { get; set; }
    }

    [XmlRoot("branchen-rating", IsNullable = true)]
    public class Branchenfragenkatalog
    {
        [XmlArray(ElementName = "fragen", IsNullable = true), XmlArrayItem(typeof(BranchenFrage), ElementName = "frage")]
        public BranchenFrage[] fragen;

        /// <summary>
        /// Weights are checked separately for internal and external use: a sum of 0 spreads them
        /// equally, e.g. four questions get 0.25 each; a sum more than 0.001 away from 1 only shows
        /// a warning and leaves the weights unchanged. With no questions the sum is 0 and nothing
        /// is assigned.
        /// </summary>
        public void CheckGewichte()
        {
            var translator = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
            var sum = fragen.Sum(f => f.GewichtIntern);
            if (sum == 0)
                foreach (var f in fragen)
                    f.GewichtIntern = 1.0 / (fragen.Length);
            else if (Math.Abs(sum - 1.0) > 0.001)
                Evdavik.Services._CentralServices.Console(Evdavik.Central.Instance).Prompt(translator["MsgBox.WeightQuestions"], Evdavik.ConsoleCategory.Warning);
            sum = fragen.Sum(f => f.GewichtExtern);
            if (sum == 0)
                foreach (var f in fragen)
                    f.GewichtExtern = 1.0 / (fragen.Length);
            else if (Math.Abs(sum - 1.0) > 0.001)
                Evdavik.Services._CentralServices.Console(Evdavik.Central.Instance).Prompt(translator["MsgBox.WeightQuestions"], Evdavik.ConsoleCategory.Warning);
        }


        public BranchenFrage FindFrage(int nr)
        {
            return fragen.FirstOrDefault(f => f.nr == nr);
        }

        /// <summary>
        /// Returns NaN for an unknown question number or an option index outside the options array.
        /// </summary>
        public float OptionToResult(int nr, int opt)
        {
            var rc = FindFrage(nr);
            if (rc == null) return float.NaN;
            if ((opt < 0) | (opt >= rc.options.Length)) return float.NaN;
            return rc.options[opt].value;
        }

        /// <summary>
        /// Parses the text with the current culture and returns the index of the first option whose
        /// value lies within 0.001 of it; unparsable text, an unknown question or no match gives
        /// -1.
        /// </summary>
        public int ResultToOption(int nr, string result)
        {
            var rc = FindFrage(nr);
            if (rc != null)
            {
                if (!double.TryParse(result, NumberStyles.Any, null, out var v))
                    return -1;
                for (var i = 0; i < rc.options.Length; i++)
                    if (Math.Abs(rc.options[i].value - v) < 0.001) return i;
            }
            return -1;
        }
    }

    public class BranchenFrage
    {
        public short nr;
        public string titel;
        public string text;
        public double GewichtExtern;
        public double GewichtIntern;
        [XmlArray(ElementName = "options", IsNullable = true), XmlArrayItem(typeof(branchenoption), ElementName = "option")]
        public branchenoption[] options = null;
        /// <summary>
        /// Integer flag read with the question; 0 by default.
        /// </summary>
        public int KO = 0;
    }

    public class branchenantwort : IIdentifier
    {
        public int nr { get; set; }
        public string answer { get; set; }
        public int antwort { get; set; }
        public string remark { get; set; }

        /// <summary>
        /// -1 for both number and answer marks an answer not yet set, which IDEmpty checks via the
        /// number.
        /// </summary>
        public branchenantwort()
        {
            nr = -1;
            antwort = -1;
        }


        public branchenantwort(int nr, int antwort)
        {
            this.nr = nr;
            this.antwort = antwort;
        }

        public object ID() => nr;

        public bool IDEmpty() => nr == -1;

        /// <summary>
        /// Uses int.Equals(object), so only a boxed int with the same number matches.
        /// </summary>
        public bool IDEquals(object keys) => nr.Equals(keys);
    }


    public class Branchengroesse
    {
        [XmlElement("branche")]
        public Branchenkennzahl[] branchen { get; set; }

        [XmlAttribute]
        public int index { get; set; }

        [XmlAttribute]
        public string name { get; set; }

        /// <summary>
        /// Returns null for a negative index or when no key figure has that index.
        /// </summary>
        public Branchenkennzahl branche(int branchenindex)
        {
            if (branchenindex < 0) return null;
            return branchen.FirstOrDefault(b => b.index == branchenindex);
        }
    }
}
