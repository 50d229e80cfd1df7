using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Sim;
//using Evdavik.SimFoundation;
using System;
using teldarel.data;
using System.Linq;
using System.Collections.Generic;
namespace norlebex.gesamtrating {
	public interface IRatingPart {
		string Label {get;}
		string id {get;}
		double DisplayValue {get;}
		double InternalValue {get;}
		string Note {get;}
		int ToLine();
	}
	
	public class Gesamtrating2: IRatingPart {
		readonly IRatingPart direct;
		readonly IRatingPart teil;
		public Gesamtrating2(IRatingPart direct, IRatingPart teil) {
			this.direct=direct;
			this.teil=teil;
		}
		public string Label => "Gesamtrating";
		public  string id => "gesamtrating2";
		public double DisplayValue => InternalValue;
		public double InternalValue {
			get {
				var beta=SimOptions.RisikoOptions().Beta;
				// The blend is weighted by beta but never falls below the direct rating. With
				// direct 2, teil 4 and beta 0.6, the result is max(2, 1.2+1.6) = 2.8. With teil 1,
				// it is max(2, 1.6) = 2.
				return Math.Max(direct.InternalValue, (direct.InternalValue*beta)+(teil.InternalValue*(1-beta)));
			}
		}
		public string Note => throw new NotImplementedException();
		public int ToLine() => (int)Math.Round(InternalValue);
	}
	public class DirektRating: IRatingPart {
		Findings m_sim;
		int year;
		string YearLabel;
		string m_abortcondition;
		public DirektRating(Findings sim, string abortcondition, int year, string YearLabel) {
			this.year=year;
			this.YearLabel=YearLabel;
			m_abortcondition=abortcondition;
			this.m_sim = sim;
		}
		public string Label => "Direktrating "+YearLabel;
		public  string id => "direktrating";
		public double DisplayValue => InternalValue;
		/// <summary>
		/// The value is NaN when there are no findings or no Likeliness entry for the abort
		/// condition in this year. Otherwise the entry's Probability is converted by P_To_R15.
		/// </summary>
		public double InternalValue => this.m_sim==null? double.NaN
			: this.m_sim.Likeliness[m_abortcondition, year,0] == null? double.NaN
			: BaseRatingData.P_To_R15((float)this.m_sim.Likeliness[m_abortcondition, year,0].Probability);
		public string Note => throw new NotImplementedException();
		public int ToLine() => (int)Math.Round(InternalValue);
	}
	public class FinanzratingMW: IRatingPart {
		readonly SafeWrap<Findings> m_sim;
		public FinanzratingMW(IDocument doc) {
			m_sim = SimResult.Findings.Wrap(doc);
		}
		public string Label => "Finanzrating (aus MW)";
		public  string id => "finanzratingMW";
		/// <summary>
		/// The value is recomputed from the wrapped findings on every read, and InternalValue and
		/// ToLine each read it again.
		/// </summary>
		public double DisplayValue => teldarel.MJPlanung.FinanzratingFunction.MWFinanzrating(m_sim.Content, 0,0);
		public double InternalValue => DisplayValue;
		public string Note => throw new NotImplementedException();
		public int ToLine() {
			if(double.IsNaN(DisplayValue)) return 0;
			return (int)Math.Round(DisplayValue);
		}
	}
	public class Gesamtrating: IRatingPart {
		readonly IRatingPart line;
		readonly IRatingPart columns;
		readonly RatingMatrix matrix;
		public Gesamtrating(RatingMatrix matrix, IRatingPart line, IRatingPart columns) {
			this.matrix=matrix;
			this.line=line;
			this.columns = columns;
		}
		public string Label => "Gesamtrating";
		public  string id => "gesamtrating";
		public double DisplayValue => InternalValue;
		public double InternalValue {
			get {
				var li = line.ToLine()-1;
				var co = columns.ToLine()-1;
				if(0<=li && 0<=co && li<matrix.lines.Length && co<matrix.lines[0].cells.Length) return matrix[li,co].value;
				return double.NaN;
			}
		}
		public string Note => throw new NotImplementedException();
		public int ToLine() => (int)Math.Round(InternalValue);
	}
	public class RisikenAusRelevanz: IRatingPart {
 		readonly Risiko[] risiken;
 		readonly IRisikoOptions options;
		public RisikenAusRelevanz(Risiko[] risiken, IRisikoOptions options) {
			this.risiken=risiken;
			this.options=options;
		}
		public string Label => "Risiken (aus Relevanz)";
		public  string id => "risiken";
		public double DisplayValue => InternalValue;
		public double InternalValue => BaseRatingData.P_To_R15((float)Risiken());
		public string Note => throw new NotImplementedException();
		public int ToLine() {
			if(double.IsNaN(InternalValue)) return 0;
			return (int)Math.Round(InternalValue);
		}
		/// <summary>
		/// Risks are combined as independent events. The chance that none occurs is the product of
		/// (1 - relevance probability), with each probability capped at podmax, and the result is
		/// the complement. Probabilities 0.1 and 0.2 give 1 - 0.9*0.8 = 0.28. A null or empty array
		/// gives 0.
		/// </summary>
		public double Risiken() {
			if(risiken==null || risiken.Length==0) return 0;
			var m_pg=1.0;
			foreach(var r in risiken) m_pg*=1-Math.Min(options.podmax, options.PodRelevanz(r.Relevanz));
			return 1-m_pg;
		}
	}
	public class QualitativesRating: IRatingPart {
		SafeWrap<Evdavik.Survey.SurveyResults> m_results;
		public QualitativesRating(IDocument doc) {
			m_results=new SafeWrap<Evdavik.Survey.SurveyResults>(doc, "NORLEBEX.Survey");
		}
		public string Label => "Qualitative Rating";
		public  string id => "Survey";
		/// <summary>
		/// The survey total maps linearly: 9 gives 1 and 155 gives 5. Higher totals are capped at
		/// 5, while totals below 9 fall under 1 because there is no floor.
		/// </summary>
		public double DisplayValue => Math.Min(5, 1+ 4*(m_results.Content.Total()-9)/146.0);
		public double InternalValue => DisplayValue;
		public string Note => throw new NotImplementedException();
		public int ToLine() => (int)Math.Round(DisplayValue);
	}
	public class Teilrating: IRatingPart {
		readonly IRatingPart line;
		readonly IRatingPart columns;
		readonly RatingMatrix matrix;
		public Teilrating(RatingMatrix matrix, IRatingPart line, IRatingPart columns) {
			this.matrix=matrix;
			this.line=line;
			this.columns = columns;
		}
		public string Label => "Result Zukunftspotential+Risiken";
		public  string id => "teilrating";
		public double DisplayValue => InternalValue;
		public double InternalValue {
			get {
				// This is the same 1-based matrix lookup as Gesamtrating, and it returns NaN when
				// either index is out of range.
				var li = line.ToLine()-1;
				var co = columns.ToLine()-1;
				if(0<=li && 0<=co && li<matrix.lines.Length && co<matrix.lines[0].cells.Length) return matrix[li,co].value;
				return double.NaN;
			}
		}
		public string Note => throw new NotImplementedException();
		public int ToLine() => (int)Math.Round(InternalValue);
	}

	public class ZukunftspotentialRating: IRatingPart {
		readonly Zukunftspotential zukunft;
		public IEnumerable<IRatingPart> Parts {get;}
		public ZukunftspotentialRating(IEnumerable<IRatingPart> parts, Zukunftspotential zukunft) {
			Parts=parts;
			this.zukunft=zukunft;
		}
		/// <summary>
		/// Sums each part's value times the weight stored under its id. A value above BadInfluence
		/// is raised by its excess times BadInfluenceWeight; with threshold 3 and weight 0.5, a
		/// value of 4 becomes 4.5. One NaN part makes the whole result NaN, and the sum is clamped
		/// to 1..5.
		/// </summary>
		public double Zukunftspotential() {
			double rating=0;
			var options = SimOptions.RisikoOptions();
			var badInfl=options.BadInfluence;
			var badInflWeight=options.BadInfluenceWeight;
			foreach (var P in Parts) {
				var i = P.InternalValue;
				if(double.IsNaN(i)) return double.NaN;
				if(i>badInfl) i+=(i-badInfl)*badInflWeight;
				rating+=(float)(i *zukunft[P.id]);
			}
			return Math.Min(5f, Math.Max(1f, rating));
		}

		string IRatingPart.Label => "Zukunftspotential";
		string IRatingPart.id => "zukunftspotential";
		double IRatingPart.DisplayValue => Zukunftspotential();
		double IRatingPart.InternalValue => Zukunftspotential();
		string IRatingPart.Note => throw new NotImplementedException();
		int IRatingPart.ToLine() {
			// Zukunftspotential is evaluated up to twice here, and each evaluation rereads every
			// part.
			if(double.IsNaN(Zukunftspotential())) return 0;
			else return (int)Math.Round(Zukunftspotential());
		}
	}
}
