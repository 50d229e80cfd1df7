/*
 * Supplies the document-bound data behind the overall rating. RatingData wraps the company
 * document in an RDoc and resolves the reference year, the next year and the risks from it. It
 * also adds the KO3 check. The cockpit, simulation and gesamtrating subclasses only pass their
 * arguments on. The sensitivity variant carries correction fields and routes RisikoGesamtrating to
 * the sensitivity calculation.
 */
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Aggr;
using Evdavik.Services;
namespace norlebex.gesamtrating {
	using Jahresabschluss = teldarel.data.Jahresabschluss;
	public abstract class RatingData: BaseRatingData {
		protected readonly RDoc m_unt;
		public RatingData(BaseGesamtRating bgr, IDocument unt): base(bgr, new RDoc(unt)) {
			// m_unt is read from the base's m_doc after the base constructor has stored the new
			// RDoc.
			m_unt=m_doc;
		}
		/// <summary>
		/// Returns the translated KO3 text plus a line break when reference-year ErgebnisVorSteuer
		/// plus eigenkapital is not positive (for example -50 + 40), or when next-year eigenkapital
		/// is not positive. Otherwise it returns an empty string, so the result can be appended
		/// unconditionally.
		/// </summary>
		public string KO3() {
			if(
				this.ReferenceYear()["ErgebnisVorSteuer"]+
				this.ReferenceYear()["eigenkapital"]<=0
				|| this.NextYear()["eigenkapital"]<=0
			) return $"{m_doc.Central().Translator()["KO3"]}\r\n";
			return string.Empty;
		}
		public override Jahresabschluss ReferenceYear() => m_unt.Jahresabschluesse.letzter();
		/// <summary>
		/// This uses planungen[0], so at least one planning entry has to exist.
		/// </summary>
		public override Jahresabschluss NextYear() => this.m_unt.planungen[0];
		public override teldarel.data.Risiko[] risiken() => m_unt.doc.Risikoinventar().Risiken;
	}
	public class RatingDataCockpit: RatingData {
		public RatingDataCockpit (IDocument unt, BaseGesamtRating bgr): base(bgr, unt) {}
	}
	public class RatingDataCockpitSimulation: RatingDataCockpit {
		public RatingDataCockpitSimulation(IDocument unt, BaseGesamtRating bgr): base(unt, bgr) {}
	}
	public class RatingDataGesamtrating: RatingData {
		public RatingDataGesamtrating (IDocument unt, BaseGesamtRating bgr): base(bgr, unt) {}
	}
	public class RatingDataSensitivitaetSimulation: RatingDataCockpit {
		public double[] fkorrektur;
		public int korrektby = 0;
		public teldarel.data.Risiko korrektrisk = null;

		public RatingDataSensitivitaetSimulation (IDocument unt, BaseGesamtRating bgr): base(unt, bgr)
			=> this.fkorrektur = new double[8];
		/// <summary>
		/// The current korrektrisk and korrektby are passed through, so they have to be set before
		/// this is called.
		/// </summary>
		public override float RisikoGesamtrating(teldarel.data.IRisikoOptions options) => m_bgr.RisikoGesamtratingSensitivitaet(this, options, m_unt.Jahresabschluesse.letzter(), korrektrisk, korrektby);
		public RDoc unt => this.m_unt;
	}
}
