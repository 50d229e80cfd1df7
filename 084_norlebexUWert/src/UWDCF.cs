/// <summary>
/// Alle gemeinsamen Eigenschaften der Cash-Flow-Diskontierung als Unternehmenswertmethode
/// </summary>
using System;
using System.Collections.Generic;
using System.Linq;

using Evdavik;
using Evdavik.Documents;
using Evdavik.Properties;
using Evdavik.Formatting;
using Evdavik.Aggr;
using Evdavik.Sim;
using Evdavik.TimeSeries;
using Investigator;

using teldarel.MJPlanung;

namespace norlebex.UWert
{
	/// <summary>
	/// Zugriff auf die Parameter der Diskontierung
	/// </summary>
	public abstract class UWDCF : UW_FK, IDescription
	{
		private readonly Ergebnisbezug m_ergebnisbezug;

		private readonly WachstumsParameter m_wp; // Wachstumsparameter
		protected readonly double pensionsrueckstellungen;
		protected readonly double nettobankverbindlichkeiten;
		protected readonly ACParam ac;

		/// <summary>
		/// Diskontsatz eines Planungsjahres
		/// </summary>
		public abstract IDiskont Diskontsatz();

		/// <summary>
		/// Source für die Diskontierung
		/// </summary>
		public abstract double Zahlung(int year);
		
		public UWDCF(UWDocument doc, SimResultAlternative ms) : base(doc, ms){
			m_wp = doc.Wachstum;
			ac = doc.ACParam;
			m_ergebnisbezug = Ergebnisbezug.Create(u, m_sra);
			m_ekb=new XRisikomengen(()=> new Risikomengen(doc, ms, m_sra.Lengths.phase0==0));
			nettobankverbindlichkeiten=m_ergebnisbezug.OhneNBV? 0.0 : doc.ist_nettobankverbindlichkeiten;
			pensionsrueckstellungen=(m_ergebnisbezug.OhneNBV || !u.usepensionskosten)? 0.0 : doc.ist_pensionsrueckstellungen;
		}

		#region Basis-Implementationen
		
		/// <summary>
		/// Adjusts the terminal value for the probability of default, read at TVPeriod. The result
		/// is 0 when no adjustment is chosen or when the abort condition is empty, so that the
		/// terminal value stays plain Gordon growth.
		/// </summary>
		protected double BedPD(){
			switch (u.PDAnpassen) {
					case PDAnpassen.abortcondition:
					// The suffix "2" is appended to the abort condition name before the likelihood
					// lookup. The label in BedPDLabel uses the name without it.
					return (ac.IsAbortEmpty? 0.0 :m_sra.SafeLikeliness(ac.AbortCondition+"2", TVPeriod));
					case PDAnpassen.finanzrating:
					return m_sra.SafeResult("FinanzratingPD", TVPeriod).mw;
					case PDAnpassen.finanzratingmw:
					return RatingPod.R15_To_P((float)FinanzratingFunction.MWFinanzrating(m_sra.Findings, TVPeriod, m_sra.Alternative));
					default:
					return 0;
			}
		}

		protected string BedPDLabel() {
			switch (u.PDAnpassen) {
					case PDAnpassen.abortcondition:
						return ac.IsAbortEmpty ? string.Empty : DefaultResultLabel.PositionResultLabel(m_doc).PositionLabel(ac.AbortCondition, FormatGrading.Raw);
					case PDAnpassen.finanzrating:
						return DefaultResultLabel.PositionResultLabel(m_doc).PositionLabel("FinanzratingPD", FormatGrading.Raw);
					case PDAnpassen.finanzratingmw:
						return "Finanzrating Mittelwerte";
					default:
						return string.Empty;
			}
		}

		/// <summary>
		/// Uses a fresh discount object stepped to TVPeriod, so earlier stepping by other callers
		/// does not carry over.
		/// </summary>
		public double DiskontsatzTV(double zahlung) {
			IDiskont diskont=Diskontsatz();
			diskont.StepTo(TVPeriod);
			return diskont.EinzelDiskontFaktor(zahlung, TVPeriod);
		}

		/// <summary>
		/// Gordon multiple taken from the adjusted rate. With rate 0.08, growth 0.02 and PD 0 the
		/// divisor is 0.08 - 0.02 = 0.06, which gives a multiple of about 16.7. A NaN rate passes
		/// through as NaN.
		/// </summary>
		public double TerminalValueMultiple () { return 1.0 / DiskontzinsTV (DiskontsatzTV (Zahlung (TVPeriod))); }  // 1 / (Diskontzins für TV + (Wachstumsrate - 1))

		// general computation of discount rate as input for terminal value. Derivates may override. 
		public double DiskontzinsTV (double diskontsatz) {
			// Without a simulation there is no PD or growth basis, so NaN is returned and
			// propagates into every value derived from the terminal value.
			if (!m_sra.Simulated)
				return double.NaN;

			// Gordon wird in Ordnung so geändert, dass 
			// WachstumsrateUmsatz2 immer der Endwert Jahr 1 eingesetzt wird.
			if (diskontsatz - w.WachstumsrateUmsatz2 <= 0.0)
				return double.NaN;
			// The guard above compares the raw rate against growth before PD is applied. A rate at
			// or below growth would give a zero or negative divisor.
			double BEDPD = BedPD (); // probability of default (PW length)

			// This equals rate - g + PD*(1+g). Example: rate 0.08, g 0.02, PD 0.01 gives 0.08 +
			// 0.01 - 0.0198 = 0.0702.
			return diskontsatz + (BEDPD - w.WachstumsrateUmsatz2 * (1.0 - BEDPD)); // WachstumsrateUmsatz2 statt w.wachstumsrateEBIT
		}

		// Zahlungsunterschied, auftretend am Ende des jeweiligen Jahres
		// Die letzte Periode von 0 bis TVPeriod enthält die Zahlungsdifferenz für den Restwert TV (Wachstum auf BEV wird korrigiert).
		protected double Zahlungskorrektur(int year) {
			// NaN marks a missing simulation and is kept distinct from a correction of 0.
			if (!m_sra.Simulated)
				return double.NaN;
			double Korrektur = 0;
			if (this.Ergebnisbezug.CorrectCEInvest) {
				double bevEnde, bevEnde1;
				// In the terminal year the capital increase is the growth rate times the ending
				// operating assets, e.g. 0.02 * 1000 = 20.
				if (year == TVPeriod) { // Wachstum der Investitionen auf Wachstumsniveau
					double Wx2 = w.WachstumsrateUmsatz2;
					bevEnde = m_sra?.Result("betriebsnotwendigesvermoegenCE", TVPeriod)?.mw ?? double.NaN;
					Korrektur = Wx2 * bevEnde;
				} else if (year > 0) {
					//Phase1+ : Wechsel auf Wachstumsrate
					bevEnde = m_sra?.Result("betriebsnotwendigesvermoegenCE", year)?.mw ?? double.NaN;
					// A missing result for either year yields NaN. The difference is not treated
					// as zero.
					bevEnde1 = m_sra?.Result("betriebsnotwendigesvermoegenCE", year - 1)?.mw ?? double.NaN;
					Korrektur = bevEnde - bevEnde1;
				} else // Startwachstum (Phase0 & Istjahr letzes)
					Korrektur = (m_sra?.Result("betriebsnotwendigesvermoegenCE", year)?.mw ?? double.NaN) - m_istjahr["betriebsnotwendigesvermoegenCE"];
				// Only the equity share of the asset change is charged, e.g. a change of 50 at an
				// equity ratio of 0.4 gives 20.
				if (this.Ergebnisbezug.OhneNBV) {
					// BEW refinanziert nur das EK.
					// Die Finazierung des BEV erfolgt mit EK/NBV
					double aktiv = Korrektur;
					Korrektur = aktiv * (m_sra?.Result("eigenkapitalquote", year)?.mw ?? double.NaN);
				}
			}
			return Korrektur;
		}
		public bool ZahlungswertUnterSubstanzwert () { return Zahlungswert () < Substanzwert (); }

		public bool ZahlungswertUnterSubstanzwertZumStichtag () { return FundamentalerWertZahlungMitsteuer () < SubstanzwertZumStichtag (); }
		
		/// <summary>
		/// Floors the payment value by book equity at the valuation date, which itself is never
		/// below 0.
		/// </summary>
		public override double Unternehmenswert () { return Math.Max (FundamentalerWertZahlungMitsteuer (), SubstanzwertZumStichtag ()); }

		public double AnteiligesJahr(){
			// The +1 counts the valuation date itself. Example: a valuation date 90 days after the
			// start in a 365-day year gives 91/365. The result can exceed 1 or turn negative if
			// the date lies outside the first plan year.
			double tageimersten = (u.stichtag - Planungen[0].startdate).TotalDays + 1;
			double tageimjahr = (Planungen[0].enddate - Planungen[0].startdate).TotalDays;
			return tageimersten/tageimjahr;
		}
		
		public double EigenkapitalZumStichtag(){
			if (!m_sra.Simulated)
				return double.NaN;
			// The whole-year difference serves as the result index. A valuation date before the
			// first plan year keeps the actual equity without any retained profit.
			int diffjahre = u.stichtag.Year-Planungen[0].startdate.Year;
			return (diffjahre<0)? eigenkapital : eigenkapital + (m_sra?.Result("Bilanzgewinn", diffjahre)?.mw ?? double.NaN);
		}
		public double pensionsrueckstellungenZumStichtag(){
			if (!m_sra.Simulated)
				return double.NaN;
			if(m_ergebnisbezug.OhneNBV)
				return 0.0;	// Ohne Nettobankverlindilchkeiten, auch keine Pensionsrücklagen
			int diffjahre = u.stichtag.Year-Planungen[0].startdate.Year;
			// Interpolates between the actual and the planned provision by the year fraction. With
			// fraction 0.25, actual 100 and plan 200 this gives 125.
			return (diffjahre<0)? pensionsrueckstellungen : pensionsrueckstellungen*(1-AnteiligesJahr()) + (m_sra?.Result("pensionsrueckstellungen", diffjahre)?.mw ?? double.NaN)*AnteiligesJahr();
		}
		public double nettobankverbindlichkeitenZumStichtag(){
			if (!m_sra.Simulated)
				return double.NaN;
			if(m_ergebnisbezug.OhneNBV)
				return 0.0;	// Ohne Nettobankverlindilchkeiten
			int diffjahre = u.stichtag.Year-Planungen[0].startdate.Year;
			// Same interpolation as for pension provisions, applied to net bank debt.
			return (diffjahre<0)? nettobankverbindlichkeiten : nettobankverbindlichkeiten*(1-AnteiligesJahr()) + (m_sra?.Result("nettobankverbindlichkeiten", diffjahre)?.mw ?? double.NaN)*AnteiligesJahr();
		}
		public double SubstanzwertZumStichtag(){
			return Math.Max(0,EigenkapitalZumStichtag());
		}

		/// <summary>
		/// Diskontsatz für den Stichtag (auch unterjährig)
		/// </summary>
		public double DiskontsatzFuerStichtag(){
			// For a negative total value the rate is mirrored around the risk-free rate, 2*rlz -
			// r. With rlz 0.03 and r 0.08 this gives -0.02. A negative value then still shrinks
			// toward zero when compounded to the valuation date.
			if(GesamtunternehmenswertOhneSteuer()<0)
				return 2 * u.rlz - DiskontsatzTV(Zahlung(TVPeriod));
			else return DiskontsatzTV(Zahlung(TVPeriod));
		}
		public double ZahlungswertZumStichtag(){
			return Zahlungswert ();
		}
		public double FundamentalerWertStichtag () {
			if (ZahlungswertUnterSubstanzwertZumStichtag ())
				return SubstanzwertZumStichtag ();
			else
				return FundamentalerWertZahlungMitsteuer ();
		}
		
		/// <summary>
		/// FundamentalerWertStichtag + pensionsrueckstellungenZumStichtag + nettobankverbindlichkeitenZumStichtag
		/// </summary>
		public double EnterpriseValue(){ return FundamentalerWertStichtag() + nettobankverbindlichkeitenZumStichtag () + pensionsrueckstellungenZumStichtag();}
		#endregion
		
		
		/* Unternehmenswert vor Fremdfinanzierung: W(Z~)=W1(Z~)+W2 (Z~)*/
		public double Unternehmenswert0 () { return InternUnternehmenswert (0, LaengePhase0); }
		public double Unternehmenswert1 () { return InternUnternehmenswert (LaengePhase0, LaengePhase0 + w.LaengePhase1); }
		#region Stichtag
		/// <summary>
		/// Diskontierung auf den Stichtag (auch unterjährig ohne Vollausschüttungsrestriktion)
		/// </summary>
		public double GesamtunternehmenswertOhneSteuerStichtag(){
			// Compounds forward by the elapsed part of the first year, because the discounting
			// targets the start of the plan.
			return GesamtunternehmenswertOhneSteuer()*Math.Pow(1+DiskontsatzFuerStichtag(), AnteiligesJahr());
		}
		#endregion
		
		#region Basis-Implementation für virtuellen Classen
		/// <summary>
		/// Phases 0 and 1 are summed in a single pass so that a sale year ends the summation early.
		/// Unternehmenswert2 is added on top without that check.
		/// </summary>
		public double GesamtunternehmenswertOhneSteuer () { return InternUnternehmenswert (0, LaengePhase0 + w.LaengePhase1) + Unternehmenswert2 (); }
		public double GesamtunternehmenswertInklSteuer () { return GesamtunternehmenswertOhneSteuer () + TaxShield (); }
		
		public double GesamtunternehmenswertInklSteuerStichtag(){
			return GesamtunternehmenswertInklSteuer()*Math.Pow(1+DiskontsatzFuerStichtag(), AnteiligesJahr());
		}

		#endregion
		

		#region Beschreibung für den Investigator

		public virtual void Description (DescriptionType type, List<string> content) {
			switch (type) {
				case DescriptionType.Name: content.Add ("DCF"); break;
				case DescriptionType.Metadata:
					content.Add ("W(<tilde>Z</tilde>)=Max(W(<tilde>Z</tilde>), EK, 0)");
					content.Add ("W(<tilde>Z</tilde>)="
					             + Sequences.Index ("W", "1") + "(<tilde>Z</tilde>)"
					             + "+" + Sequences.Index ("W", "2") + "(<tilde>Z</tilde>)"
					             + "+" + Sequences.Index ("W", "TV") + "(<tilde>Z</tilde>)"
					             + (m_ergebnisbezug.OhneNBV? string.Empty : "- <offset><base>NettoBV</base><sub>ist</sub></offset>"));
					break;
			}
		}
		#endregion
		
		#region Berechnung di Diskontierung
		/// <summary>
		/// Berechnung des Unternehmenswertfragments für Phase i
		/// </summary>
		/// <param name="fromyear">Anfangsjahr, ab dem berechnet wird</param>
		/// <param name="stopbeforeyear">Exklusiv das Endjahr der Berechnung ...</param>
		/// <returns>W(i)</returns>
		protected double InternUnternehmenswert(int fromyear, int stopbeforeyear){
			// An empty or reversed range contributes 0.
			if(fromyear >= stopbeforeyear)
				return 0;
			double sum=0;
			IDiskont diskont=Diskontsatz();
			for (int i = fromyear; i < stopbeforeyear; i++) {
				// StepTo must advance in year order before Diskont, because the discount
				// accumulates across years.
				diskont.StepTo(i);	// Diskontsatz planen
				sum += diskont.Diskont(Zahlung(i)); // Akt. Wert der i-ten Zahlung
				if (Verkaufsjahr(i)) { // Abbruch der Planung, da das Unternehmen verkauft wurde
					// The sale price uses its own equity-cost discount at rlz, stepped to the sale
					// year, and not the running discount above.
					IDiskont diseinzel=DiskontEKK.CreateDiskont(u.EKK(), m_sra, u.rlz);
					diseinzel.StepTo(i);
					// Payments after the sale year are dropped. The discounted sale price after
					// tax is added instead.
					return Verkaufspreis(sum, diseinzel);
				}
			}
			return sum;
		}
		/// <summary>
		/// Berechne den Unternehmenswert der im Terminal Value
		/// TerminalValueMultiple: Berechnung der Zahlungsdifferenz
		/// </summary>
		/// <returns></returns>
		public double Unternehmenswert2(){
			if(!m_sra.Simulated)
				return double.NaN;
			// Vorsicht beim PW hier auf der richtigen Position stehen!! auf Seite  GetDiskont(fromyear, stopbeforeyear)
			IDiskont diskont=Diskontsatz();
			// Stepping to TVPeriod-1 discounts the terminal payment to the start of its year. The
			// multiple then capitalises it.
			diskont.StepTo(TVPeriod-1);
			// Nur den normalen DiskontFaktor holen, nicht den EyrischFaktor
			double sum = diskont.Diskont(Zahlung(TVPeriod));
			sum *= TerminalValueMultiple();
			// A fictitious sale also applies the sale tax to the terminal value.
			if(u.HasVerkaufFiktiv())
				sum*=1-u.PersoenlicheSteuer.VerkaufsSteuer;
			return sum;
		}
		/// <summary>
		/// um nettobankverbindlichkeitenZumStichtag nicht doppelt zu betrachten,
		/// ZahlungswertZumStichtag() benutzen
		/// </summary>
		public double Zahlungswert () { return GesamtunternehmenswertInklSteuerStichtag () - nettobankverbindlichkeitenZumStichtag() - pensionsrueckstellungenZumStichtag(); }
		public virtual double TaxShield () { return 0; }

		public double FundamentalerWertZahlungMitsteuer () { return Zahlungswert (); }

		#endregion
		
		public double Substanzwert () {
			return Math.Max (0, eigenkapital);
		}
		public Ergebnisbezug Ergebnisbezug { get { return m_ergebnisbezug; } }
		
		public int LaengePhase0 {get { return m_sra.Lengths.phase0;}}
		public int TVPeriod { get { return m_sra.Lengths.phase0 + m_sra.Lengths.phase1; }}
		public WachstumsParameter w { get { return m_wp; } }
		
		/// <summary>
		/// A sale year counts only with a simulation, because the sale price needs simulated
		/// results.
		/// </summary>
		protected bool Verkaufsjahr(int year) {
			if (u.IsVerkaufsjahr(year))
				return m_sra.Simulated;
			else return false;
		}
		/// <summary>
		/// Addiert den diskontierten Verkaufspreis nach Verkaufssteuer.
		/// </summary>
		/// <param name="sum">Summe vor Korrektur für den Verkauf</param>
		/// <param name="diskont">Diskontierung des Verkaufspreises</param>
		/// <returns>Ergebnis nach Fiktivverkauf</returns>
		protected double Verkaufspreis(double sum, IDiskont diskont) {
			if(!m_sra.Simulated)
				return double.NaN;
			Result resEndwertPreis=m_sra.Result(Positionen.EndwertPreis, u.Endwert.Year);
			// If no end value price result exists, the sum comes back unchanged instead of NaN.
			if(resEndwertPreis==null)
				return sum;
			else return sum + diskont.Diskont(resEndwertPreis.mw * (1.0 - u.PersoenlicheSteuer.VerkaufsSteuer));
		}
	}
}
