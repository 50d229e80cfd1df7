/*
 * Keeps a list of branchenantwort answers, each an option number keyed by question nr and
 * serialized as an items array. A Branchenfragenkatalog turns options into results. gesamt maps
 * the weighted total onto a 1-to-5 scale using the totals for options 0, 2 and 4, and IsKO names
 * questions answered with option 4 that carry a KO flag. Korrektur shifts one answer and
 * ResetKorrektur restores it, so the two are used in pairs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace teldarel.data
{
    [System.Xml.Serialization.XmlInclude(typeof(branchenantwort[]))]
    public class rating
    {
        [XmlIgnore]
        private readonly List<branchenantwort> m_items = new List<branchenantwort>();

        public rating Clone()
        {
            // MemberwiseClone copies the m_items reference, so the clone and the original share
            // one answer list.
            return (rating)this.MemberwiseClone();
        }

        [XmlArray("items"), XmlArrayItem("antwort")]
        public branchenantwort[] _list_
        {
            // XmlSerializer assigns the whole array here; the getter returns a new array each
            // time, so edits to it do not reach m_items.
            set
            {
                m_items.Clear();
                if (value != null)
                {
                    m_items.AddRange(value);
                }
            }
            get
            {
                return m_items.ToArray();
            }
        }
        [XmlIgnore]
        public IEnumerable<branchenantwort> items
        {
            get
            {
                return m_items;
            }
        }

        /// <summary>
        /// The first answer with this nr wins; a newly added answer has option -1.
        /// </summary>
        public branchenantwort Find(int nr, bool bAddIfNotPresent = false)
        {
            foreach (branchenantwort item in m_items)
            {
                if (item.nr == nr)
                {
                    return item;
                }
            }
            if ( bAddIfNotPresent )
            {
                var t = new branchenantwort(nr, -1);
                m_items.Add(t);
                return t;
            }
            return null;
        }

        public double FindAnswer(int nr, Branchenfragenkatalog katalog)
        {
            // When no answer has this nr, FirstOrDefault yields 0, not NaN.
            return m_items.Where(f => f.nr == nr).Select(f => katalog.OptionToResult(nr, f.antwort)).FirstOrDefault();
        }

        /// <summary>
        /// Adds a random option 0..4 for each question without removing existing answers, so one nr
        /// can appear twice.
        /// </summary>
        public void GenerateSample(Branchenfragenkatalog katalog, int seed)
        {
            var r = new Random((int)(DateTime.Now.ToFileTime() * seed));
            foreach (var f in katalog.fragen)
            {
                m_items.Add(new branchenantwort((int)f.nr, r.Next(5)));
            }
        }
        /// <summary>
        /// Starts every question at option 2, then visits the questions in random order and moves
        /// answers toward a random target between 1 and 5 until gesamt is within 0.15 of it.
        /// </summary>
        public void GenerateSample2(Branchenfragenkatalog katalog, int seed)
        {
            DateTime dat = DateTime.Now;
            var r = new Random((int)((dat.ToFileTime() % 32278) * seed));
            double zielgesamt = 1 + r.NextDouble() * 4;
            int[] q = new int[katalog.fragen.Length];
            int ii = 0;
            foreach (var f in katalog.fragen)
            {
                m_items.Add(new branchenantwort((int)f.nr, 2));
                q[ii] = (int)f.nr;
                ++ii;
            }
            shuffle(q);

            double gesamt = this.gesamt(true, katalog);
            ii = 0;
            double delta = 0.3;
            foreach (int i in q)
            {
                // Last picks the entry added above when an older answer has the same nr.
                branchenantwort bf = m_items.Last(a => a.nr == i);
                // The step drops to 0.15 once half the questions are visited; this test can only
                // detect that for an even question count.
                if (ii == katalog.fragen.Length / 2.0)
                {
                    delta = 0.15;
                }
                if (Math.Abs(gesamt - zielgesamt) <= 0.15)
                {
                    break;
                }
                // Far below the target sets option 4, slightly below picks 3 or 4, far above sets
                // 0, and slightly above picks 1 or 2.
                if (gesamt + delta < zielgesamt)
                {
                    bf.antwort = 4;
                }
                else if (gesamt < zielgesamt)
                {
                    bf.antwort = 3 + r.Next(2);
                }
                else if (gesamt - delta > zielgesamt)
                {
                    bf.antwort = 0;
                }
                else
                {
                    bf.antwort = 1 + r.Next(2);
                }
                gesamt = this.gesamt(true, katalog);
                ++ii;
            }
        }

        /// <summary>
        /// Returns NaN for no answers or for any NaN result, and skips answers whose nr the catalog
        /// does not know. Totals at all options 2, 0 and 4 map to 3, 1 and 5. Example: option
        /// results 10, 5 and 0 for options 0, 2 and 4, weight 1 and a result of 7.5 give 3 −
        /// 2·2.5/5 = 2.
        /// </summary>
        public double gesamt(bool intern, Branchenfragenkatalog katalog)
        {
            double result = 0;
            double worst = 0;
            double best = 0;
            double defaultV = 0;
            if (m_items.Count == 0)
            {
                return double.NaN;
            }
            foreach (branchenantwort item in m_items)
            {
                BranchenFrage f = katalog.FindFrage(item.nr);
                if (f != null)
                {
                    double r = katalog.OptionToResult(item.nr, item.antwort);
                    if (double.IsNaN(r))
                    {
                        return double.NaN;
                    }
                    double g = intern ? f.GewichtIntern : f.GewichtExtern;
                    result += r * g;
                    best += katalog.OptionToResult(item.nr, 4) * g;
                    worst += katalog.OptionToResult(item.nr, 0) * g;
                    defaultV += katalog.OptionToResult(item.nr, 2) * g;
                }
            }
            if (result >= defaultV)
            {
                return 3 - 2 * (result - defaultV) / (worst - defaultV);
            }
            return 5 - 2 * (result - best) / (defaultV - best);
        }

        public int GetOption(int nr)
        {
            branchenantwort i = this.Find(nr);
            if (i == null)
            {
                return -1;
            }
            return i.antwort;
        }

        public string[] IsKO(Branchenfragenkatalog katalog)
        {
            List<string> result = new List<string>();
            foreach (branchenantwort item in m_items)
            {
                BranchenFrage f = katalog.FindFrage(item.nr);
                // Answer option 4 on a question with nonzero KO reports that question's titel.
                if ((f != null && item.antwort == 4 && f.KO != 0))
                {
                    result.Add(f.titel);
                }
            }
            return result.ToArray();
        }

        /// <summary>
        /// Only one correction is remembered; a second Korrektur before ResetKorrektur overwrites
        /// it.
        /// </summary>
        [XmlIgnore]
        int m_corrected;
        [XmlIgnore]
        int m_oldvalue;
        public bool Korrektur(int index, int correctby)
        {
            branchenantwort answers = this.Find(index);
            if (answers == null)
            {
                return false;
            }
            m_corrected = index;
            m_oldvalue = answers.antwort;
            // Example: option 3 corrected by +2 is clamped to 4; option 1 corrected by -3 becomes
            // 0.
            answers.antwort = Math.Min(4, Math.Max(0, m_oldvalue + correctby));
            return true;
        }

        public void ResetKorrektur()
        {
            // Expects a successful Korrektur since the last reset; after a reset m_corrected is 0,
            // so the next reset looks up nr 0.
            this.Find(m_corrected).antwort = m_oldvalue;
            m_corrected = 0;

        }
        /// <summary>
        /// Draws indexes, redrawing any already taken, to build a permutation and then reorders
        /// array by it; its own Random ignores the seed passed to GenerateSample2.
        /// </summary>
        private static void shuffle(int[] array)
        {
            Random r = new Random();

            //just indexes - index is assumed value
            int[] shuffled = new int[array.Length];
            int shuffledLength = 0;

            while (shuffledLength < array.Length)
            {
                int i = r.Next(array.Length);

                bool found = false;
                for (int j = 0; j < shuffledLength; j++)
                {
                    if (shuffled[j] == i)
                    {
                        found = true;
                        break;
                    }
                }

                //index already taken: draw again
                if (found)
                {
                    continue;
                }

                //index wasn't detected yet: assignement done
                shuffled[shuffledLength] = i;
                shuffledLength++;
            }

            int[] shuffled_field = new int[array.Length];
            for (var i = 0; i != array.Length; ++i)
            {
                shuffled_field[i] = array[shuffled[i]];
            }
            for (var i = 0; i != array.Length; ++i)
            {
                array[i] = shuffled_field[i];
            }
        }

        /// <summary>
        /// Converts each text answer to an option through the catalog and clears the text, so a
        /// repeated call keeps the options unchanged.
        /// </summary>
        public void update(Branchenfragenkatalog katalog)
        {
            foreach (branchenantwort item in m_items)
            {
                if (!string.IsNullOrEmpty(item.answer))
                {
                    item.antwort = katalog.ResultToOption(item.nr, item.answer);
                }
                item.answer = null;
            }
        }

        public int length
        {
            get
            {
                return m_items.Count;
            }
        }
    }
}
