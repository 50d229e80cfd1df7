/*
 * Holds one rating's answers, keyed by SGF index and question number, along with manual per-group
 * options and weight overrides, and turns them into scores against a BranchenAttraktivitaet
 * catalogue. Question scores come from the catalogue's OptionToResult and are averaged per group
 * by weight in WertungGruppeSGF. A manual group option stands in when a group is incomplete, and
 * GesamtSGF combines the groups. Weights come from the override list when it has an entry for a
 * question number, otherwise from the question itself.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace norlebex.GFAnalyse
{
	[XmlType("branchenrating", Namespace = "GFAnalyse")]
	[XmlInclude(typeof(BranchenAntwort[]))]
	[XmlInclude(typeof(BranchenGewichte[]))]
	public class BranchenRating
	{
		public delegate void GewichtChangedEventHandler();
		/// <summary>
		/// Raised only by SetGewicht; ClearGewichte and the XML setter change weights without
		/// raising it.
		/// </summary>
		public event GewichtChangedEventHandler GewichtChanged;

		protected readonly List<BranchenAntwort> m_items;

		protected readonly List<BranchenAntwort> m_gruppen;

		protected readonly List<BranchenGewichte> m_gewichte;

		/// <summary>
		/// The serializer reads and writes through array copies; assigning replaces the list
		/// contents, and null leaves the list empty.
		/// </summary>
		[XmlElement("gewichte")]
		public BranchenGewichte[] _gewichte { get => m_gewichte.ToArray(); set { m_gewichte.Clear(); if (value != null) m_gewichte.AddRange(value); } }

		[XmlElement("gruppe")]
		public BranchenAntwort[] _gruppen { get => m_gruppen.ToArray(); set { m_gruppen.Clear(); if (value != null) m_gruppen.AddRange(value); } }

		[XmlElement("antwort")]
		public BranchenAntwort[] _items { get => m_items.ToArray(); set { m_items.Clear(); if (value != null) m_items.AddRange(value); } }

		public BranchenAntwort this[int index] { get { return _items[index]; } set { m_items[index] = value; } }

		public BranchenRating()
		{
			m_items   = new List<BranchenAntwort>();
			m_gruppen = new List<BranchenAntwort>();
			m_gewichte = new List<BranchenGewichte>();
		}

		public void ClearGewichte()
		{
			m_gewichte.Clear();
		}

		public int Gewicht(string nr)
		{
			var f = m_gewichte.FirstOrDefault(g => g.Nr == nr);
			// -1 marks a number with no override, whereas GewichtDefault falls back to the
			// question's own weight.
			return f != null ? f.Gewicht : -1;
		}

		public void SetGewicht(string nr, int value)
		{
			var g = m_gewichte.FirstOrDefault(h => (h.Nr == nr));
			if (g != null) g.Gewicht = value;
			else m_gewichte.Add(new BranchenGewichte(nr, value));
			GewichtChanged?.Invoke();
		}

		public void ClearGroupOption(BranchenAttraktivitaet katalog, int gruppe, int sgf)
		{
			var gr = FindGroupOption(gruppe, sgf);
			if (gr != null) m_gruppen.Remove(gr);
			var g = katalog.gruppen[gruppe];

			var toRemove = new List<BranchenAntwort>();

			// Matches are collected first because removing from m_items while enumerating it would
			// throw. Only answers to this group's questions for the given SGF are removed.
			foreach (BranchenAntwort item in m_items)
				foreach (BranchenFrage frage in g.Fragen)
					if ((item.Nr == frage.Nr) && (item.SGF == sgf))
						toRemove.Add(item);

			foreach (var i in toRemove)
				m_items.Remove(i);
		}

		private BranchenAntwort FindAnswer(int sgf, string nr)
		{
			return m_items.FirstOrDefault(f => (f.Nr == nr && f.SGF == sgf));
		}

		public float FindAnswer(int sgf, string nr, BranchenAttraktivitaet katalog)
		{
			BranchenAntwort f = FindAnswer(sgf, nr);
			if (f == null) return float.NaN;

			return katalog.OptionToResult(nr, f.Antwort);
		}

		public BranchenAntwort FindGroupOption(int gruppe, int sgf)
		{
			// Group options reuse BranchenAntwort with the group index stored as text in Nr, so
			// group 2 is found under "2".
			return m_gruppen.FirstOrDefault(x => (x.Nr == gruppe.ToString() && x.SGF == sgf));
		}

		public float GesamtSGF(BranchenAttraktivitaet katalog, SGF gf)
		{
			float total = 0.0f;
			float totalweights = 0.0f;
			int cntGroups = katalog.gruppen.Length;
			float[] groupWeights = new float[cntGroups];
			for (int i = 0; i < cntGroups; i++)
			{
				for (int j = 0; j < katalog.gruppen[i].Fragen.Length; j++)
					groupWeights[i] += (float)GewichtDefault(katalog.gruppen[i].Fragen[j]);

				totalweights += groupWeights[i];
			}
			for (int i = 0; i < cntGroups; i++)
			{
				// Each group counts in proportion to its summed question weights: groups weighing
				// 2 and 6 with results 3 and 1 give 2/8*3 + 6/8*1 = 1.5.
				total += groupWeights[i] / totalweights * WertungGruppeManualSGF(i, katalog, gf);
			}
			return total;
		}

		public int GetGroupOption(int gruppe, int sgf)
		{
			var a = FindGroupOption(gruppe, sgf);
			if (a == null) return -1;
			return a.Antwort;
		}

		public int GetOption(int sgf, string nr)
		{
			BranchenAntwort r = FindAnswer(sgf, nr);
			if (r == null) return -1;
			return r.Antwort;
		}

		public int GewichtDefault(BranchenFrage bf)
		{
			var g = m_gewichte.FirstOrDefault(x => x.Nr == bf.Nr);
			return g != null ? g.Gewicht : bf.Gewicht;
		}

		public void SetGroupOption(int gruppe, int sgf, int opt)
		{
			var a = FindGroupOption(gruppe, sgf);
			if (a == null)
			{
				a = new BranchenAntwort(sgf, gruppe.ToString(), opt);
				m_gruppen.Add(a);
			}
			else
				a.Antwort = opt;
		}

		/// <summary>
		/// Returns true only when the stored answers change; a negative opt removes an existing
		/// answer and is ignored when there is none.
		/// </summary>
		public bool SetOption(int sgf, string nr, int opt)
		{
			var a = FindAnswer(sgf, nr);
			if (a != null)
			{
				if (a.Antwort == opt) return false;
				if (opt >= 0) a.Antwort = opt; else m_items.Remove(a);
				return true;
			}
			else if (opt >= 0)
			{
				a = new BranchenAntwort(sgf, nr, opt);
				m_items.Add(a);
				return true;
			}
			return false;
		}

		public float WertungGruppeManualSGF(int gruppe, BranchenAttraktivitaet katalog, SGF SGF)
		{
			float r = WertungGruppeSGF(gruppe, katalog, SGF);
			// NaN here means a weighted question of the group is unanswered, so the manual group
			// option, if one is set, replaces the computed value.
			if (float.IsNaN(r))
			{
				var a = FindGroupOption(gruppe, SGF.index);
				if (a != null) return katalog.gruppen[gruppe].OptionToResult(a.Antwort);
			}
			return r;
		}

		public float WertungGruppeSGF(int gruppe, BranchenAttraktivitaet katalog, SGF gf)
		{
			var gruppe_instance = katalog.gruppen[gruppe];
			float groupWeights = gruppe_instance.Fragen.Sum(x => GewichtDefault(x));
			float result = 0;
			foreach (BranchenFrage frage in gruppe_instance.Fragen)
			{
				int w = GewichtDefault(frage);
				// Questions with zero or negative weight are skipped, so their missing answers do
				// not turn the group result into NaN.
				if (w > 0)
				{
					result += (w / groupWeights) * FindAnswer(gf.index, frage.Nr, katalog);
				}
				if (float.IsNaN(result)) return float.NaN;
			}

			return result;
		}
	}
}
