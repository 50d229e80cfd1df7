/*
 * Values a company with a risk-premium approach. The Create factories read Ergebnisbezug.OhneNBV
 * from the document parameters and the simulation alternative, and return either the equity
 * variant or the WACC entity variant. DetailLines assembles the labelled report rows from the
 * value methods, and Zahlung supplies each year's cash flow, which the subclass's Diskontsatz then
 * discounts.
 */
using System;
using System.Collections.Generic;
using Evdavik.Documents;

using Evdavik.Aggr;
using Evdavik.Algebra;
// using Evdavik.SimBody;
// using Evdavik.SimFoundation;
// using Evdavik.Summary;

namespace norlebex.UWert
{
	public abstract class UWRisikozuschlag : UWDCF
	{
		protected UWRisikozuschlag(UWDocument doc, SimResultAlternative ms)
			: base(doc, ms)
		{
		}

		/// <summary>
		/// A fresh Ergebnisbezug is built on every call; OhneNBV selects UWZuschlagEquity,
		/// otherwise UWWACCEntity.
		/// </summary>
		public static UWRisikozuschlag Create(UWDocument doc, SimResultAlternative ms)
		{
			if (Ergebnisbezug.Create(doc.UWParameter, ms).OhneNBV)
				return new UWZuschlagEquity(doc, ms);
			else
				return new UWWACCEntity(doc, ms);
		}

		/// <summary>
		/// to retrieve the wacc parameters that are used in the UW (which differ between years)
		/// </summary>
		public static UWRisikozuschlag Create(UWDocument doc, SimResultAlternative ms, WACC wacc)
		{
			// Callers may use this overload only when OhneNBV is false, because in the equity case
			// it throws InvalidOperationException.
			if (Ergebnisbezug.Create(doc.UWParameter, ms).OhneNBV)
				throw new System.InvalidOperationException(); // this makes no sense: Equity reports require no WACC as diskont rate
			else
				return new UWWACCEntity(doc, ms, wacc);
		}

		/// <summary>
		/// Rows come in a fixed order: the three phase values first, then the branch rows for the
		/// chosen basis, then the optional personal-tax row last.
		/// </summary>
		public override IEnumerable<UWLine> DetailLines()
		{
			List<UWLine> l = new List<UWLine>();

			var t = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);

			l.Add(new UWLine(t["VC.UnternehmenswertPhase0"], this.Unternehmenswert0()));
			l.Add(new UWLine(t["VC.UnternehmenswertPhase1"], this.Unternehmenswert1()));
			// The NanSymbol text differs by basis, naming the equity cost rate or the WACC.
			l.Add(new UWLine(t["VC.UnternehmenswertPhase2"], this.Unternehmenswert2()) { NanSymbol = this.Ergebnisbezug.OhneNBV ? "EKK <= W2" : "WACC <= W2" });
			if (Ergebnisbezug.OhneNBV)
				if (this.ZahlungswertUnterSubstanzwertZumStichtag())
				{
					l.Add(new UWLine(t["VC.WertDerZahlungenNachErtragswertmethode"], this.Zahlungswert()) { style = "result" });
					l.Add(new UWLine(t["VC.Eigenkapitalausstattung"], this.Unternehmenswert()));
					l.Add(new UWLine(t["VC.UnternehmenswertNachErtragswertmethode"], this.Unternehmenswert()) { style="result" });
				}
				else l.Add(new UWLine(t["VC.UnternehmenswertNachErtragswertmethode"], this.Unternehmenswert()) {style="result" });
			else
			{
				// Only the entity branch adds the net bank debt row, whose label gets a leading
				// minus.
				l.Add(new UWLine(string.Format("- {0}", CulturePositionLabel.GetLabel("Nettobankverbindlichkeiten")), this.nettobankverbindlichkeiten));
				if (this.ZahlungswertUnterSubstanzwertZumStichtag())
				{
					l.Add(new UWLine(t["VC.WertDerZahlungenNachWACC-Ansatz"], this.Zahlungswert()) { style = "result" });
					l.Add(new UWLine(t["VC.Eigenkapitalausstattung"], this.Unternehmenswert()));
					l.Add(new UWLine(t["VC.UnternehmenswertNachWACC-Ansatz"], this.Unternehmenswert()) { style = "result" });
				}
				else
					l.Add(new UWLine(t["VC.UnternehmenswertNachWACC-Ansatz"], this.Unternehmenswert()) { style = "result" });
			}

			// With personal tax enabled, an extra row scales the value, e.g. 1,000,000 × 0.8
			// UnternehmensAnteil gives 800,000.
			if (u.PersoenlicheSteuer.Enabled)
				l.Add(new UWLine(t["VC.UnternehmenswertNachWACCPSlSteuer-Ansatz"], this.Unternehmenswert() * u.PersoenlicheSteuer.UnternehmensAnteil) { style = "result" });

			return l;
		}

		public override string Label()
		{
			return "Risikozuschlag-Methode";
		}

		/// <summary>
		/// retrieves the cash flow for one year as is to be calculated from within the UWert
		/// </summary>
		public override double Zahlung(int year)
		{
			// The yearly payment is the after-tax payment minus the correction, e.g. 500 − 20 =
			// 480.
			return this.Ergebnisbezug.ZahlungNachSteuer(year) - this.Zahlungskorrektur(year);
		}
	}

	public class UWZuschlagEquity : UWRisikozuschlag
	{
		public UWZuschlagEquity(UWDocument doc, SimResultAlternative ms)
			: base(doc, ms)
		{
		}

		/// <summary>
		/// The equity variant discounts with u.EKK(), passing the simulation alternative and u.rlz.
		/// </summary>
		public override IDiskont Diskontsatz()
		{
			return DiskontEKK.CreateDiskont(u.EKK(),m_sra,u.rlz);
		}
	}
}
