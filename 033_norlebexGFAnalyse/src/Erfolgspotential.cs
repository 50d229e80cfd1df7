/*
 * Stores answers per question number and SGF index together with per-question weights, and derives
 * question results and overall scores from them using a definition catalogue. Questions not marked
 * PerSGF keep their answer under index 0, while PerSGF questions are answered per SGF and
 * averaged. score and scoreSGF fold the weighted average onto an inverted 4-to-0 scale, and
 * scoreSquare takes a root mean square instead.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.GFAnalyse
{
	[XmlType("Erfolgspotential")]
	[XmlInclude(typeof(Antwort))]
	[XmlInclude(typeof(Wichtung))]
	public class Erfolgspotential
	{
		[XmlArray("Antworten"), XmlArrayItem("antwort", typeof(Antwort))]
		public List<Antwort> antworten;	// list of answers
		[XmlArray("Wichtungen"), XmlArrayItem("wichtung", typeof(Wichtung))]
		public List<Wichtung> wichtungen;

		public Erfolgspotential()
		{
			antworten  = new List<Antwort>();
			wichtungen = new List<Wichtung>();
		}

		#region Antwort

		public Antwort FindAntwort( string index, int sgf )
		{
			return antworten.FirstOrDefault( a => a.nr == index && a.sgf==sgf );
		}

		public int GetOption( string frageindex, int sgf )
		{
			var a = FindAntwort( frageindex, sgf );
			if( a != null ) return a.antwort;
			return -1;
		}
		/// <summary>
		/// An existing answer is overwritten even with a negative value, but a negative value never
		/// creates a new entry.
		/// </summary>
		public void SetOption( string frageindex, int sgf, int antwort )
		{
			var a = FindAntwort( frageindex, sgf );
			if( a != null )
				a.antwort = antwort;
			else {
				//not found
				if( antwort >= 0 )
					antworten.Add( new Antwort( frageindex, sgf, antwort ) { antwort = antwort } );
			}
		}

		#endregion Antwort

		#region Wichtung

		public int GetWichtung( string index )
		{
			var w = wichtungen.FirstOrDefault(e => (e.Nr == index));
			return w == null ? 0 : w.Gewicht;
		}
		/// <summary>
		/// Weights of zero or less are not added as new entries, though an existing entry can be
		/// set to zero; GetWichtung reports 0 in both cases.
		/// </summary>
		public void SetWichtung( string index, int gewicht )
		{
			var w = wichtungen.FirstOrDefault(e => (e.Nr == index));
			if( w != null ) 
				w.Gewicht = gewicht;
			else	// not found, add it
				if(gewicht>0) wichtungen.Add(new Wichtung(index, gewicht));
		}

		public int SummeWichtung()
		{
			return wichtungen.Sum(w=>w.Gewicht);
		}

		#endregion Wichtung

		public float ResultFrage(string frageindex, norlebex.GFAnalyse.definition.Erfolgspotentiale def, Geschaeftsfelder SGF)
		{
			var f = def.FindFrage(frageindex);
			if(f.PerSGF)
				return SGF._items.Sum(sgf =>f.OptionToResult(GetOption(frageindex, sgf.index))) /SGF.Length;
			else
				return f.OptionToResult(GetOption(frageindex, 0));
		}

		/// <summary>
		/// Returns the raw option index rather than the mapped result; for PerSGF questions, any
		/// unanswered SGF makes the whole result NaN.
		/// </summary>
		public float ResultFrage04(string frageindex, norlebex.GFAnalyse.definition.Erfolgspotentiale def, Geschaeftsfelder SGF)
		{
			if(!def.FindFrage(frageindex).PerSGF) {
				int answer = GetOption(frageindex, 0);
				if (answer < 0) return float.NaN;
				return answer;
			}
			else {
				int answerPerSGF = 0;
				for (int i = 0; i < SGF.Length; i++) {
					int option = GetOption(frageindex, SGF[i].index);
					if (option < 0) return float.NaN;
					answerPerSGF += option;
				}
				return ((float)answerPerSGF / (float)SGF.Length);
			}
		}

		public float ResultFrageSGF(string frageindex, norlebex.GFAnalyse.definition.Erfolgspotentiale def, SGF gf)
		{
			var f = def.FindFrage(frageindex);
			if (f.PerSGF)
				return f.OptionToResult(GetOption(frageindex, gf.index));
			else
				return f.OptionToResult(GetOption(frageindex, 0));
		}

		public float score(norlebex.GFAnalyse.definition.Erfolgspotentiale def, Geschaeftsfelder SGF)
		{
			if (antworten.Count == 0) return float.NaN;
			int sum_v = SummeWichtung();
			// Each question's result is weighted by its share of the summed weights.
			float ResultCalc = def.Fragen.Sum(f => ResultFrage(f.Nr, def, SGF) * GetWichtung(f.Nr) / sum_v);
			if (float.IsNaN(ResultCalc)) return ResultCalc;
			// Below the mean the result maps linearly from MinValue→4 to MeanValue→2, and above it
			// from MeanValue→2 to MaxValue→0. With Min 1, Mean 3 and Max 5, a result of 2 gives 3
			// and a result of 4 gives 1.
			if (ResultCalc < def.MeanValue)
				return 4f - 2f * (ResultCalc - def.MinValue) / (def.MeanValue - def.MinValue);
			else
				return 2f - 2f * (ResultCalc - def.MeanValue) / (def.MaxValue - def.MeanValue);
		}

		public float scoreSGF(norlebex.GFAnalyse.definition.Erfolgspotentiale def, SGF gf)
		{
			if (antworten.Count == 0) return float.NaN;
			int sum_v = SummeWichtung();
			float ResultCalc = def.Fragen.Sum(f => ResultFrageSGF(f.Nr, def, gf) * GetWichtung(f.Nr) / sum_v);
			if (float.IsNaN(ResultCalc)) return ResultCalc;
			if (ResultCalc < def.MeanValue)
				return 4f - 2f * (ResultCalc - def.MinValue) / (def.MeanValue - def.MinValue);
			else
				return 2f - 2f * (ResultCalc - def.MeanValue) / (def.MaxValue - def.MeanValue);
		}


		public float scoreSquare(norlebex.GFAnalyse.definition.Erfolgspotentiale def, Geschaeftsfelder SGF)
		{
			if (antworten.Count == 0) return float.NaN;
			float ResultCalc = (float)def.Fragen.Sum(f => Math.Pow(ResultFrage(f.Nr, def, SGF), 2));
			if (float.IsNaN(ResultCalc)) return ResultCalc;
			return (float)Math.Sqrt(ResultCalc / def.Fragen.Length);
		}

	}
}
