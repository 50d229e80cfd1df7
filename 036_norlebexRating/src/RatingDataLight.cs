/*
 * Supplies the cockpit rating with its inputs from the document: the risk inventory, the
 * multi-year financial rating, the latest annual statement, the tuning settings and four
 * self-assessment scores. The scores come from a SelfRatingData passed in at construction. When
 * that object is null, every score reads as NaN instead of failing.
 */
using Evdavik;
using Evdavik.Basics;
using Evdavik.Elements;
using Evdavik.Elements.Table;

using Evdavik.Documents;
using Evdavik.Controls;
// using Evdavik.Render.Figures;
// using Evdavik.Basics.Statistic;

using teldarel.rating;
using teldarel.data;

using norlebex.Risiken;

namespace norlebex.Rating
{
	public class RatingDataLight : RatingDataCockpit
	{
		/// <summary>
		/// May be null when the document holds no self-rating. Each score property checks for null
		/// before reading it.
		/// </summary>
		protected readonly SelfRatingData m_selfrating;

		public RatingDataLight(IDocument doc, BaseGesamtRating bgr, SelfRatingData srd) : base(doc, bgr)
		{
			this.m_selfrating = srd;
		}


		public override Risiko[] risiken()
		{		
			return m_doc.doc.Get<Risikoinventar>(RI.Risikoinventar).Risiken;
		}

		public override MehrjahresFinanzrating Finanzrating()
		{
			return m_doc.doc.Get<MehrjahresFinanzrating>(UP.Finanzkennzahlen);
		}



		#region selfrating

		public override float erfolgspotentiale
		{
			// Converts the stored double to float. A missing self-rating and an unset score both
			// give NaN.
			get { return m_selfrating == null ? float.NaN : (float)m_selfrating.erfolgspotentiale; }
		}

		public override float branchen
		{
			get { return m_selfrating == null ? float.NaN : (float)m_selfrating.branchen; }
		}

		public override float bankbeziehung
		{
			get { return m_selfrating == null ? float.NaN : (float)m_selfrating.bankbeziehung; }
		}

		public override float Risiko15
		{
			get { return m_selfrating == null ? float.NaN : (float)m_selfrating.risiko15; }
		}

		#endregion

		/// <summary>
		/// The reference year is the last annual statement that the document's statement collection
		/// returns.
		/// </summary>
		public override Jahresabschluss ReferenceYear()
		{
			return m_doc.Jahresabschluesse.letzter();
		}

		public override RatingTuning Tuning
		{
			get 
			{
				return (teldarel.rating.RatingTuning)m_doc.doc["TELDAREL.RTuning"]; 
			}
		}

	}
}
