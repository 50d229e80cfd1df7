/*
 * Holds a user's quick-check answers grouped by perspective and scores them against a Quickcheck
 * definition. SetDefinition has to run before scoring or the strengths/weaknesses extraction,
 * because both read the stored definition; it builds one answer per defined question and matches
 * perspectives by position. Each answer keeps a chosen option index (-1 for unanswered) and a
 * weight index 0..2 that selects a factor from EPGewichte. Perspektive.score maps the weighted
 * option results to a scale with option 0 at 1, option 2 at 3 and option 4 at 5.
 * StaerkenSchwaechenItems ranks weighted deviations, and Korrektur/ResetKorrektur shift one answer
 * and undo the shift.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using teldarel.data.erfolgspotentiale.definition;

namespace teldarel.data.erfolgspotentiale
{
    [XmlType("Antwort")]
    public class antwort
    {
        [XmlText()]
        public int _antwort { get; set; }

        [XmlAttribute()]
        public string nr { get; set; }

        [XmlAttribute()]
        public string remark { get; set; }

        [XmlAttribute()]
        public int wichtung { get; set; }

        /// <summary>
        /// A new answer starts unanswered (-1) with weight index 1.
        /// </summary>
        public antwort()
        { wichtung = 1; _antwort = -1; }

        public antwort(string nr)
        {
            this.nr = nr;
            this.wichtung = 1; this._antwort = -1;
        }

        public bool IsEmpty()
        {
            return _antwort < 0;
        }

        /// <summary>
        /// Returns NaN for an unanswered or out-of-range option; otherwise EPGewichte[wichtung] /
        /// sumweight times (option value - 4). Example: wichtung 2 (factor 3), sumweight 6 and
        /// option value 1 give 3/6 * (1 - 4) = -1.5. A wichtung outside 0..2 indexes past
        /// EPGewichte.
        /// </summary>
        public double scoremiddle(double sumweight, ref frage frage, float[] epgewichte)
        {
            if (_antwort < 0 | _antwort >= frage.options.Length)
                return double.NaN;
            return (double)(epgewichte[wichtung] / sumweight) * (double)(frage.options[_antwort].value - 4f);
        }
    }

    /// <summary>
    /// Die Sample-Klasse für das Erfolgspotential wie es in UProfil verwendet wird. Diese Klasse enthält die vom Anwender eingegebenen Antworten.
    /// 
    /// \image html doc4.png
    /// 
    /// \sa SetDefinition
    /// </summary>
    public class Erfolgspotential
    {
        /// <summary>
        /// Die einzelnen Bewertungen pro Frage aus dem Quick-Check.
        /// </summary>
        [XmlElement("Perspektive")]
        public Perspektive[] perspektiven;

        /// <summary>
        /// Set by SetDefinition and read by the rating and strengths/weaknesses methods.
        /// </summary>
        [XmlIgnore]
        private Quickcheck def;

        /// <summary>
        /// Remembers only the single answer last changed by Korrektur and its value before the
        /// change.
        /// </summary>
        [XmlIgnore]
        private string m_corrected;

        [XmlIgnore]
        private int m_oldvalue;


        /// <summary>
        /// Die Gewichte für die EP-Summe. 
        /// Dieses Array hat 3 Werte für die 3 Bedeutungsstufen {Irrelevant, Mind. Wichtig, Sehr Wichtig}.
        /// </summary>
        [XmlIgnore]
        public float[] EPGewichte = new float[] { 0, 1, 3 };

        /// <summary>
        /// Flattens the answers of all perspectives into one list, which is empty when perspektiven
        /// is null.
        /// </summary>
        public ICollection<antwort> antworten()
        {
            var ret = new List<antwort>();
            if (perspektiven != null)
            {
                foreach (var item in perspektiven)
                {
                    ret.AddRange(item.antworten);
                }
            }
            return ret;
        }

        public antwort Find(string index)
        {
            foreach (var px in perspektiven)
            {
                var tmp = px[index];
                if (tmp != null)
                    return tmp;
            }
            return null;
        }

        /// <summary>
        /// Generiert automatisch Sample-Daten in den Antworten. 
        /// </summary>
        /// <param name="def"></param>
        public void GenerateSample(Quickcheck def)
        {
            SetDefinition(def);
            var rnd = new Random();
            foreach (var item in perspektiven)
                item.GenerateSample(rnd);
        }

        /// <summary>
        /// Die Gesamtbewertung der Erfolgspotentiale.
        /// </summary>
        /// <returns>Gesamtbewertung</returns>
        public float GesamtratingErfolgspotentiale()
        {
            return Perspektive.score(antworten(), def, EPGewichte);
        }

        /// <summary>
        /// Prüft ob alle Fragen beantwortet wurden.
        /// </summary>
        /// <returns>True, wenn alle Fragen beantwortet wurden. Sonst False.</returns>
        public bool IsFull()
        {
            if (perspektiven == null || perspektiven.Length == 0)
                return false;
            bool full = true;
            foreach (var item in perspektiven)
            {
                full &= item.IsFull();
            }
            return full;
        }

        /// <summary>
        /// Die Korrektur nochmal rückgängig machen.
        /// </summary>
        public void ResetKorrektur()
        {
            // Restores the value saved by the most recent Korrektur; an earlier correction is lost
            // once a second one overwrites the saved state.
            set_antwort(m_corrected, m_oldvalue);
            m_corrected = string.Empty;
        }

        /// <summary>
        /// Das Erfolgspotential 3 Indexpunkte nach oben oder unten korrigieren.
        /// </summary>
        /// <param name="index">Die Frage die zu korrigieren ist</param>
        /// <param name="correctby">3 für hoch, -3 für runter</param>
        public void Korrektur(string index, int correctby)
        {
            m_corrected = index;
            m_oldvalue = get_antwort(index);
            int antw = m_oldvalue;
            // Clamped to 0..4, e.g. 3 + 3 gives 4 and 1 - 3 gives 0; an unanswered -1 + 3 gives 2,
            // and ResetKorrektur would restore the -1.
            antw = Math.Min(4, Math.Max(0, m_oldvalue + correctby));
            set_antwort(index, antw);
        }

        /// <summary>
        /// Die Definition auf eine Erfolgspotential-Sample-Klasse anwenden, d.h. eine entsprechende Erfolgspotentiale-Sample-Klasse intitialisieren.
        /// </summary>
        /// <param name="def"></param>
        public void SetDefinition(Quickcheck def)
        {
            this.def = def;
            // A different perspective count rebuilds every perspective and discards the answers;
            // otherwise each perspective is checked against its definition by position.
            if (perspektiven == null || perspektiven.Length != def.perspektiven.Length)
            {
                perspektiven = new Perspektive[def.perspektiven.Length];
                for (int i = 0; i < def.perspektiven.Length; i++)
                {
                    perspektiven[i] = new Perspektive(def.perspektiven[i]);
                }
            }
            else
                for (int i = 0; i < def.perspektiven.Length; i++)
                {
                    perspektiven[i].SetDefinition(def.perspektiven[i]);
                }
        }

        /// <summary>
        /// Die Stärken/Schwächen-Item aufgrund der hohen und niedrigen Erfolgspotentialen erzeugen.
        /// </summary>
        /// <returns>Die Stärken/Schwächen-Items</returns>
        public staerkenschwaechen StaerkenSchwaechenItems()
        {
            staerkenschwaechen retVal;
            List<wertung> bp = new List<wertung>();
            // The divisor passed to scoremiddle is an integer sum of raw weight indices, not of
            // EPGewichte factors.
            int gewichte = 0;
            
            foreach (var item in perspektiven)
                for (int i = 0; i < item.antworten.Length - 1; i++)
                    gewichte += item.antworten[i].wichtung;
            foreach (var p in perspektiven)
            {
                // Answers are matched to the definition by nr; unknown perspectives or questions
                // and unanswered questions (NaN) are skipped.
                var defpx = def[p.nr];
                if (defpx != null)
                {
                    foreach (var a in p.antworten)
                    {
                        var frage = defpx[a.nr];
                        if (frage != null)
                        {
                            double bewertung = a.scoremiddle(gewichte, ref frage, this.EPGewichte);
                            if (!double.IsNaN(bewertung))
                                bp.Add(new wertung((float)bewertung, frage.titel));
                        }
                    }
                }
            }

            retVal.staerken = new List<string>();
            retVal.schwaechen = new List<string>();
            // With two or fewer entries both lists stay empty.
            if (bp.Count > 2)
            {
                // wertung.CompareTo sorts in descending order, so the smallest values end up at
                // the end of the list.
                bp.Sort();
                // Example: 7 entries give cnt = min(3, 5) = 3, so the strengths are taken from
                // bp[6], bp[5] and bp[4], each only if strictly lower than bp[3]; a value tied
                // with bp[3] is left out.
                var cnt = Math.Min(bp.Count/2,5);
                for (int i = bp.Count-1; i >= bp.Count - cnt; i--)
                {
                    if (bp[i].value < bp[(bp.Count - cnt - 1)].value)
                        retVal.staerken.Add(bp[i].feld);
                }

                // The weaknesses are taken from the cnt largest entries at the front, each only if
                // strictly greater than bp[cnt], the first value outside the group.
                for (int i = 0; i < cnt; i++)
                {
                    if (bp[i].value > bp[cnt].value)
                        retVal.schwaechen.Add(bp[i].feld);
                }

            }
            return retVal;
        }

        /// <summary>
        /// Returns the first match; -1 means either an unknown nr or an unanswered question, so
        /// Contains is false for both.
        /// </summary>
        public int get_antwort(string index)
        {
            foreach (var item in perspektiven)
            {
                var px = item[index];
                if (px != null)
                    return px._antwort;
            }
            return -1;
        }

        /// <summary>
        /// Every answer with that nr in every perspective is set; an unknown nr changes nothing.
        /// </summary>
        public void set_antwort(string index, int value)
        {
            foreach (var item in perspektiven)
            {
                var px = item[index];
                if (px != null)
                    px._antwort = value;
            }
        }

        public bool Contains(string index)
        {
            return get_antwort(index) >= 0;
        }

        public Perspektive get_perspektive(string index)
        {
            if (perspektiven != null)
            {
                foreach (var item in perspektiven)
                {
                    if (item.nr == index)
                        return item;
                }
            }
            return null;
        }

        public string get_remark(string index)
        {
            foreach (var item in perspektiven)
            {
                var px = item[index];
                if (px != null)
                    return px.remark;
            }
            return string.Empty;
        }

        public void set_remark(string index, string value)
        {
            foreach (var item in perspektiven)
            {
                var px = item[index];
                if (px != null)
                    px.remark = value;
            }
        }

        public int get_wichtung(string index)
        {
            int retVal = 0;
            foreach (var item in perspektiven)
            {
                var px = item[index];
                if (px != null)
                {
                    // Stored weights outside 0..2 read as 0.
                    if (px.wichtung < 0 | px.wichtung > 2)
                        return 0;

                    return px.wichtung;
                }
            }
            return retVal;
        }

        public void set_wichtung(string index, int value)
        {
            foreach (var item in perspektiven)
            {
                var px = item[index];
                if (px != null)
                {
                    // Out-of-range input is stored as 0, the "irrelevant" weight, which is also
                    // what get_wichtung reads back.
                    if (value < 0 | value > 2)
                        px.wichtung = 0;
                    else
                        px.wichtung = value;
                }
            }
        }

        /// <summary>
        /// Pairs a weighted deviation with the question title, for sorting.
        /// </summary>
        private class wertung : IComparable
        {
            public string feld;
            public float value;

            public wertung(float value, string feld)
            {
                this.value = value;
                this.feld = feld;
            }
            #region IComparable Member

            /// <summary>
            /// Returns the sign of other minus this, so larger values sort first; NaN values sort
            /// before all numbers.
            /// </summary>
            public virtual int CompareTo(object @ref)
            {
                if (float.IsNaN(((wertung)@ref).value) & float.IsNaN(this.value))
                    return 0;
                if (float.IsNaN(((wertung)@ref).value))
                    return 1;
                if (float.IsNaN(value))
                    return -1;
                return Math.Sign(((wertung)@ref).value - this.value);
            }

            #endregion
        }

        public struct staerkenschwaechen
        {
            public List<string> staerken;
            public List<string> schwaechen;
        }
    }


    [XmlType("Perspective")]
    public class Perspektive
    {
        [XmlElement]
        public antwort[] antworten { get; set; }

        [XmlAttribute()]
        public string nr { get; set; }

        public Perspektive()
        { }

        /// <summary>
        /// Creates one unanswered answer per defined question, in definition order.
        /// </summary>
        public Perspektive(definition.Perspektive p)
        {
            this.nr = p.nr;
            antworten = new antwort[p.fragen.Length];
            for (int i = 0; i < antworten.Length; i++)
            {
                antworten[i] = new antwort(p.fragen[i].nr);
            }
        }

        /// <summary>
        /// Replaces the first answer with the same nr in place; otherwise the answer is appended at
        /// the end.
        /// </summary>
        public void AddAntwort(antwort a)
        {
            antwort[] antwList = new antwort[]{a};
            if (antworten != null)
            {
                for (int i = 0; i < antworten.Length; i++)
                {
                    if (antworten[i].nr == a.nr)
                    {
                        antworten[i] = a;
                        return;
                    }
                }

                antworten = antworten.Union(antwList).ToArray();
            }
            else
                antworten = antwList;
        }

        /// <summary>
        /// Next's upper bound is exclusive, so answers fall in 0..4 and weights in 0..2.
        /// </summary>
        public void GenerateSample(Random rnd)
        {
            for (int i = 0; i < antworten.Length; i++)
            {
                antworten[i]._antwort = rnd.Next(5);
                antworten[i].wichtung = rnd.Next(3);
            }
        }

        public bool IsFull()
        {
            if (antworten == null || antworten.Length == 0)
                return false;
            return !antworten.Any(x => x.IsEmpty());
        }

        public float PerspektivenRating(Quickcheck def, float[] epgewichte)
        {
            return score(antworten, def, epgewichte);
        }

        public static float score(ICollection<antwort> items, Quickcheck def, float[] epgewichte)
        {
            var normRatingMin = 0f;
            var normRatingMax = 0f;
            var normRatingMiddleMax = 0f;
            var normRatingMiddleMin = 0f;

            if (items.Count == 0)
                return float.NaN;


            // sw adds the factor of every item, including items whose question the definition
            // lacks; e.g. weight indices 0, 1 and 2 give 0 + 1 + 3 = 4.
            float sw = 0f;
            foreach (var item in items)
                sw += epgewichte[item.wichtung];
            foreach (var antw in items)
            {
                if (def.FindFrage(antw.nr) != null)
                {
                    float gewichtung;
                    var rating = def.OptionToResult(antw.nr, antw._antwort);
                    // A single unanswered or out-of-range answer makes the whole score NaN.
                    if (float.IsNaN(rating))
                        return float.NaN;
                    // When every weight is irrelevant (factor 0), all answers count equally.
                    if (sw == 0)
                        gewichtung = (float)(1.0 / (double)items.Count);
                    else
                        gewichtung = (float)epgewichte[antw.wichtung] / sw;

                    // normRatingMin sums the results of the actual answers, and the other three
                    // sums give the results the same weights would produce if every answer were
                    // option 4, 0 or 2.
                    normRatingMin += (rating * gewichtung);
                    normRatingMiddleMin += ((float)def.OptionToResult(antw.nr, 4) * gewichtung);
                    normRatingMax += ((float)def.OptionToResult(antw.nr, 0) * gewichtung);
                    normRatingMiddleMax += ((float)def.OptionToResult(antw.nr, 2) * gewichtung);
                }
            }

            // With option values 0..4 (results 0..-4), max is 0, middleMax -2 and middleMin -4. An
            // answer of option 1 (-1) gives 3 - 2 * 1/2 = 2, and an answer of option 3 (-3) gives
            // 5 - 2 * 1/2 = 4.
            if (normRatingMin >= normRatingMiddleMax)
                return 3f - 2f * (normRatingMin - normRatingMiddleMax) / (normRatingMax - normRatingMiddleMax);
            return 5f - 2f * (normRatingMin - normRatingMiddleMin) / (normRatingMiddleMax - normRatingMiddleMin);
        }

        public void SetDefinition(definition.Perspektive def)
        {
            // Existing answers are kept when the counts match, even if their nr differ from the
            // definition.
            if (antworten == null || antworten.Length != def.fragen.Length)
            {
                antworten = new antwort[def.fragen.Length];
                for (int i = 0; i < def.fragen.Length; i++)
                {
                    antworten[i] = new antwort(def.fragen[i].nr);
                }
            }
        }

        /// <summary>
        /// The getter returns the first answer with that nr or null, and the setter replaces every
        /// answer with that nr.
        /// </summary>
        public antwort this[string index]
        {
            get
            {
                for (int i = 0; i < antworten.Length; i++)
                    if (antworten[i].nr == index)
                        return antworten[i];
                return null;
            }
            set
            {
                for (int i = 0; i < antworten.Length; i++)
                    if (antworten[i].nr == index)
                        antworten[i] = value;
            }
        }
    }
}
