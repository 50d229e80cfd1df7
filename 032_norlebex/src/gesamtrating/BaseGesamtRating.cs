/*
 * Computes an overall risk rating as a probability that combines single risks, and maps it to and
 * from a 1-to-5 scale. BaseRatingData supplies the risks and years and hands rating requests to a
 * BaseGesamtRating strategy; CreateGesamtRating always returns GesamtRating1. GesamtRating1 gives
 * each high-relevance risk a chance capped at podmax. That chance comes from its maximum damage
 * (simulated via MikroSimulation) measured against Jahresabschluss figures, or from a
 * relevance-based PoD. The result is one minus the product of the complements. Companion methods
 * rerun this with one risk's relevance shifted, or write each step out as text.
 */
using norlebex.Risiken;
using norlebex.Risiken.Zielwert;
using teldarel.data;
using teldarel.MJPlanung;
using Evdavik.Aggr;
using Evdavik.Infrastructure.Attributes;
//using Evdavik.Infrastructure.Patterns;
using Evdavik.Properties;
using System;
using System.Linq;
using System.Text;

namespace norlebex.gesamtrating
{
	public abstract class BaseGesamtRating
	{
		/// <summary>
		/// Shared simulator at its default HSW level. The overload below builds a fresh one per
		/// call, so its HSWNiveau never touches this instance.
		/// </summary>
		private readonly MikroSimulation ms = new MikroSimulation(Evdavik.Central.Instance);

		protected BaseGesamtRating() { }
		public static BaseGesamtRating CreateGesamtRating()
		{
			return new GesamtRating1();
		}

		public abstract float RisikoGesamtrating(BaseRatingData rd, IRisikoOptions options, teldarel.data.Jahresabschluss j);
		public abstract float RisikoGesamtratingSensitivitaet(BaseRatingData rd, IRisikoOptions options, teldarel.data.Jahresabschluss j, Risiko korrektrisk, int korrektby);
		public abstract string RisikoGesamtratingText(BaseRatingData rd, IRisikoOptions options, teldarel.data.Jahresabschluss j);
		public abstract string Tabelle(int r, int z);

		protected double Hoechstschaden(Risiko risk)
		{
			return ms.EW_HSW(risk).HSW;
		}
		protected double Hoechstschaden(Risiko risk, double niveau)
		{
			MikroSimulation m = new MikroSimulation(Evdavik.Central.Instance) { HSWNiveau = niveau };
			return m.EW_HSW(risk).HSW;
		}
	}

	/// <summary>
	/// Derived classes supply the years and risks. The rating methods here always pass
	/// ReferenceYear() and leave the calculation to m_bgr.
	/// </summary>
	public abstract class BaseRatingData
	{
		protected BaseGesamtRating m_bgr;
		protected RDoc m_doc;

		public abstract teldarel.data.Jahresabschluss ReferenceYear();
		public abstract teldarel.data.Jahresabschluss NextYear();
		public abstract teldarel.data.Risiko[] risiken();

		public BaseRatingData(BaseGesamtRating bgr, RDoc doc)
		{
			m_bgr = bgr;
			m_doc = doc;
		}

		/// <summary>
		/// Inverse of R15_To_P, clamped to [1, 5]. With rfaktor 0.02 and rpotenz 2, 0.18 gives
		/// (0.18 / 0.02)^(1/2) = 3, anything above 0.5 gives 5, and anything below 0.02 gives 1.
		/// NaN passes through.
		/// </summary>
		public static float P_To_R15(float value)
		{
			if (float.IsNaN(value))
				return value;

			IRisikoOptions options = SimOptions.RisikoOptions();

			return (float)Math.Min(5.0, Math.Max(1.0, Math.Pow(value / options.rfaktor, (1 / options.rpotenz))));
		}
		/// <summary>
		/// Computes rfaktor * value^rpotenz without clamping, so 3 with the values above gives
		/// 0.18. The options are read from SimOptions on every call.
		/// </summary>
		public static float R15_To_P(float value)
		{
			if (float.IsNaN(value))
				return value;

			IRisikoOptions options = SimOptions.RisikoOptions();
			return (float)(options.rfaktor * Math.Pow(value, options.rpotenz));
		}

		public virtual float risiko_p()
		{
			return RisikoGesamtrating(SimOptions.RisikoOptions());
		}
		public virtual float RisikoGesamtrating(IRisikoOptions options)
		{
			return m_bgr.RisikoGesamtrating(this, options, ReferenceYear());
		}
		public virtual string RisikoGesamtratingText(IRisikoOptions options)
		{
			return m_bgr.RisikoGesamtratingText(this, options, ReferenceYear());
		}

		public RDoc doc {
			get { return m_doc; }
		}
		/// <summary>
		/// Looked up by scalename each time it is read, so it follows whatever the current options
		/// hold.
		/// </summary>
		public RatingScale Scale
		{
			get { return FinanzratingFunction.rconstants.Scale(SimOptions.RisikoOptions().scalename); }
		}
	}

	public class GesamtRating1 : BaseGesamtRating
	{
		public override float RisikoGesamtrating(BaseRatingData rd, IRisikoOptions options, teldarel.data.Jahresabschluss j)
		{
			return RRisikoGesamtrating(rd.risiken(), options, j);
		}

		/// <summary>
		/// Recomputes the rating with korrektrisk, matched by reference, shifted by korrektby
		/// within 1..5, then restores its relevance. Unlike RRisikoGesamtrating, it always uses
		/// frequency 0.05 with the default-level maximum damage. rtf chooses the formula terms
		/// through lambda1 and lambda2 rather than by branching.
		/// </summary>
		public override float RisikoGesamtratingSensitivitaet(BaseRatingData rd, IRisikoOptions options, teldarel.data.Jahresabschluss j, Risiko korrektrisk, int korrektby)
		{
			Risiko[] risiken = rd.risiken();
			if (risiken == null || risiken.Length == 0)
				return 0.0F;

			// A lambda of 1 keeps only the BilanzsummeAktiv term in each damage formula and makes
			// t1 exactly 1. A lambda of 0 keeps only the eigenkapitalbilanziell-plus-EBIT term and
			// makes t1 the ekqmean ratio raised to p2.
			float p = 1.0F;
			float lambda1;
			float lambda2;
			if (options.rtf)
			{
				lambda1 = 0.0F;
				lambda2 = 0.0F;
			}
			else
			{
				lambda1 = 1.0F;
				lambda2 = 1.0F;
			}

			float t1 = lambda2 + (float)((1.0F - lambda2) * Math.Pow(options.ekqmean * (j["BilanzsummeAktiv"] + j["erhalteneanzahlungen"]) / (j["eigenkapitalbilanziell"] + j["VerbindlichkeitenGegenGesellschafter"]), options.p2));

			foreach (Risiko risk in risiken)
			{
				if (ReferenceEquals(risk, korrektrisk))
				{
					relevanz alt = risk.Relevanz;
					risk.Relevanz = new relevanz(Math.Min(5, Math.Max(1, alt.Value + korrektby)));
					// f is 2 for an upward shift and 0.5 for a downward or zero shift. It scales
					// both the damage and the 0.05 frequency, but only when the risk is high both
					// before and after the shift.
					double f;
					if (korrektby > 0)
						f = 2;
					else
						f = 0.5;

					// Hoechstschaden runs while the shifted relevance is set on the risk. With no
					// damages, or when the new relevance is not high, PodRelevanz of the new
					// relevance times t1 applies. So this risk counts even when a low relevance
					// would skip it in the branch below.
					if (risk.HatSchaeden() & risk.Relevanz.IsHigh)
					{
						double hoechstschaden = Hoechstschaden(risk);
						if (alt.IsHigh & risk.Relevanz.IsHigh)
							p = (float)(p * (1.0F - Math.Min(options.podmax,
								0.05 * f * (lambda1 * Math.Pow(hoechstschaden * f / options.ekqmean / (j["BilanzsummeAktiv"] + j["erhalteneanzahlungen"]), options.p1)
								+ (1.0F - lambda1) * Math.Pow(hoechstschaden * f / (j["eigenkapitalbilanziell"] + j["VerbindlichkeitenGegenGesellschafter"] + j["EBIT"]), options.p1)))));
						else
							p = (float)(p * (1.0F - Math.Min(options.podmax,
								0.05 * (lambda1 * Math.Pow(hoechstschaden / options.ekqmean / (j["BilanzsummeAktiv"] + j["erhalteneanzahlungen"]), options.p1) + (1.0F - lambda1) * Math.Pow(hoechstschaden / (j["eigenkapitalbilanziell"] + j["VerbindlichkeitenGegenGesellschafter"] + j["EBIT"]), options.p1)))));
					}
					else
						p = (float)(p * (1.0F - Math.Min(options.podmax, t1 * options.PodRelevanz(risk.Relevanz))));

					risk.Relevanz = alt;
				}
				else
				{
					// All other risks follow the usual rule: only high relevance counts, using
					// either the damage formula or the relevance PoD times t1.
					if (risk.Relevanz.IsHigh)
					{
						if (risk.HatSchaeden())
						{
							double hoechstschaden = Hoechstschaden(risk);
							p = (float)(p * (1.0F - Math.Min(options.podmax, 0.05 * (lambda1 * Math.Pow(hoechstschaden / options.ekqmean / (j["BilanzsummeAktiv"] + j["erhalteneanzahlungen"]), options.p1) + (1.0F - lambda1) * Math.Pow(hoechstschaden / (j["eigenkapitalbilanziell"] + j["VerbindlichkeitenGegenGesellschafter"] + j["EBIT"]), options.p1)))));
						}
						else
							p = (float)(p * (1.0F - Math.Min(options.podmax, t1 * options.PodRelevanz(risk.Relevanz))));
					}
				}
			}

			return (1.0F - p);
		}

		/// <summary>
		/// Writes the calculation out as CRLF-separated text using the lambda formulas of the
		/// sensitivity method with no shift. It lists the constants, some Jahresabschluss figures,
		/// the lambdas and t1, then each risk's name and relevance, and for high relevance its HSW
		/// and capped Pi. It ends with the product and the result.
		/// </summary>
		public override string RisikoGesamtratingText(BaseRatingData rd, IRisikoOptions options, teldarel.data.Jahresabschluss j)
		{
			StringBuilder sb = new StringBuilder();
			Risiko[] risiken = rd.risiken();
			if (risiken == null || risiken.Length == 0)
				sb.Append("Keine Risiken vorhanden\r\n");
			else
			{
				sb.Append("Konstanten:\r\n");
				sb.AppendFormat("PoD für Relevanz5 {0}\r\n", options.PoDRelevanz5);
				sb.AppendFormat("PoD für Relevanz4 {0}\r\n", options.PoDRelevanz4);
				sb.AppendFormat("PoD für Relevanz3 {0}\r\n", options.PoDRelevanz3);
				sb.AppendFormat("p1 {0}\r\n", options.p1);
				sb.AppendFormat("p2 {0}\r\n", options.p2);
				sb.AppendFormat("PodMax {0}\r\n", options.podmax);
				sb.AppendFormat("EKQmean {0}\r\n", options.ekqmean);

				sb.Append("\r\n");
				sb.AppendFormat("EK {0}\r\n", j["eigenkapitalwirtschaftlichbereinigt"]);
				sb.AppendFormat("EBIT {0}\r\n", j["EBIT"]);
				sb.AppendFormat("Bilanzsumme {0}\r\n", j["BilanzSummeBereinigt"]);

				sb.Append("\r\n");
				float lambda1;
				float lambda2;
				float p = 1.0F;
				if (options.rtf)
				{
					lambda1 = 0.0F;
					lambda2 = 0.0F;
				}
				else
				{
					lambda1 = 1.0F;
					lambda2 = 1.0F;
				}
				sb.AppendFormat("Lambda1 {0}\r\n", lambda1);
				sb.AppendFormat("Lambda2 {0}\r\n", lambda2);

				sb.Append("\r\n");

				double t1 = lambda2 + (float)((1.0F - lambda2) * Math.Pow(options.ekqmean * (j["BilanzsummeAktiv"] + j["erhalteneanzahlungen"]) / (j["eigenkapitalbilanziell"] + j["VerbindlichkeitenGegenGesellschafter"]), options.p2));
				sb.AppendFormat("t1 {0}\r\n", t1);

				foreach (Risiko risk in risiken)
				{
					// Shows the running product before this risk is applied; the final product is
					// printed after the loop.
					sb.AppendFormat("Produkt aller (1-p) = {0}\r\n", p);
					sb.Append("Risiko " + risk.bezeichnung() + "\r\n" +
						"Relevanz " + risk.Relevanz.ToString() + "\r\n");

					if (risk.Relevanz.IsHigh)
					{
						// HSW is simulated and printed for every high-relevance risk, even one
						// without damages.
						double hoechstschaden = Hoechstschaden(risk);
						sb.AppendFormat("HSW {0}\r\n", hoechstschaden);
						sb.AppendFormat("PHSW {0}\r\n", 0.05);
						if (risk.HatSchaeden())
						{
							sb.AppendFormat("Pi {0}\r\n", Math.Min(options.podmax,
								0.05 * (lambda1 * Math.Pow(hoechstschaden / options.ekqmean / (j["BilanzsummeAktiv"] + j["erhalteneanzahlungen"]), options.p1)
								+ (1.0F - lambda1) * Math.Pow(hoechstschaden / (j["eigenkapitalbilanziell"] + j["VerbindlichkeitenGegenGesellschafter"] + j["EBIT"]), options.p1)))
								);
							p = (float)(p * (1.0F - Math.Min(options.podmax,
								0.05 * (lambda1 * Math.Pow(hoechstschaden / options.ekqmean / (j["BilanzsummeAktiv"] + j["erhalteneanzahlungen"]), options.p1)
								+ (1.0F - lambda1) * Math.Pow(hoechstschaden / (j["eigenkapitalbilanziell"] + j["VerbindlichkeitenGegenGesellschafter"] + j["EBIT"]), options.p1)))));
						}
						else
						{
							p = (float)(p * (1.0F - Math.Min(options.podmax, (options.PodRelevanz(risk.Relevanz) * t1))));
							sb.AppendFormat("Pi {0}\r\n", Math.Min(options.podmax, options.PodRelevanz(risk.Relevanz) * t1));
						}
					}
					sb.Append("\r\n");
				}

				sb.AppendFormat("Produkt aller (1-p) = {0}\r\n", p);
				sb.AppendFormat("1 - Produkt aller (1-p) = Endergebnis r= {0}\r\n", 1.0F - p);
			}

			return sb.ToString();
		}

		/// <summary>
		/// Each high-relevance risk adds a chance pz capped at podmax, and the result is 1 minus
		/// the product of (1 - capped pz). For example, pz values 0.1 and 0.2 with podmax 0.15 give
		/// p = 0.9 * 0.85 = 0.765 and a rating of 0.235. Null or empty input, or no high-relevance
		/// risk, gives 0.
		/// </summary>
		public float RRisikoGesamtrating(Risiko[] risiken, IRisikoOptions options, teldarel.data.Jahresabschluss j)
		{
			if (risiken == null || risiken.Length == 0)
				return 0.0F;

			float p = 1.0F;

			// t1 = (ekqmean * (BilanzsummeAktiv + erhalteneanzahlungen) / (eigenkapitalbilanziell
			// + VerbindlichkeitenGegenGesellschafter))^p2. It scales the relevance PoD only when
			// rtf is set.
			float t1 = (float)Math.Pow(options.ekqmean * (j["BilanzsummeAktiv"] + j["erhalteneanzahlungen"]) / (j["eigenkapitalbilanziell"] + j["VerbindlichkeitenGegenGesellschafter"]), options.p2);

			foreach (Risiko risiko in risiken)
				if (risiko.Relevanz.IsHigh)
				{
					double pz = 0;
					if (risiko.HatSchaeden())
					{
						double hoechstschaden;
						double pHSW;

						// If PureBinomial returns a non-negative index, and HSW estimation is on
						// in the options and not disabled globally, that damage's erwartungswert
						// and haeufigkeit serve directly as maximum damage and frequency.
						// Otherwise the frequency is 0.05 and the maximum damage is simulated at
						// that level.
						int idx = risiko.PureBinomial();
						if (idx >= 0 && options.HSWSchaetzung && !MikroSimulation.DisableHSWSchaetzung)
						{
							hoechstschaden = risiko.schaeden[idx].erwartungswert;
							pHSW = risiko.schaeden[idx].haeufigkeit;
						}
						else
						{
							pHSW = 0.05;
							hoechstschaden = Hoechstschaden(risiko, pHSW);
						}

						// pz = pHSW * ratio^p1. With rtf, the damage is divided by ekqmean and by
						// BilanzsummeAktiv plus erhalteneanzahlungen; otherwise it is divided by
						// eigenkapitalbilanziell plus VerbindlichkeitenGegenGesellschafter plus
						// EBIT.
						if (options.rtf)
							pz = pHSW * Math.Pow(hoechstschaden / options.ekqmean / (j["BilanzsummeAktiv"] + j["erhalteneanzahlungen"]), options.p1);
						else
							pz = pHSW * Math.Pow(hoechstschaden / (j["eigenkapitalbilanziell"] + j["VerbindlichkeitenGegenGesellschafter"] + j["EBIT"]), options.p1);
					}
					else
					{
						pz = options.PodRelevanz(risiko.Relevanz);

						if (options.rtf)
							pz *= t1;
					}

					p = (float)(p * (1.0F - Math.Min(options.podmax, pz)));
				}

			return 1.0F - p;
		}

		public override string Tabelle(int r, int z)
		{
			return FinanzratingFunction.rconstants.ShowMatrix[1, z + 1];
		}
	}

	/// <summary>
	/// EnumName is always "Gesamtrating"; name and description go on to EnumClassAttribute as
	/// given.
	/// </summary>
	public class GesamtRatingAttribute : EnumClassAttribute
	{
		public GesamtRatingAttribute(string name, string description)
			: base(name, description)
		{ }

		public override string EnumName
		{ get { return "Gesamtrating"; } }
	}
}
