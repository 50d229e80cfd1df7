/*
 * Renders a valuation table of loans from simulation results, one row per loan plus a house-bank
 * total row. SetData supplies the loans, the title and the flag that adds the
 * without-restructuring and special-repayment columns. RenderTable then builds the header,
 * computes the discount factors, new-default arrays and abort probability that ErgLine reads from
 * fields, and calls ErgLine once per loan. ErgLine values each loan after the restructuring
 * instrument mix and, when the flag is set, also on its original phases, adding house-bank values
 * to sums passed by reference. Simulation result index 0 goes with the without-restructuring
 * calculations and 1 with the with-restructuring ones.
 */
using System;
using System.Linq;
using System.Drawing;
using teldarel.common;
using teldarel.data;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.BaseData;
using Evdavik.Documents;
using Evdavik.Controls;
using Evdavik.DropZone;
using Evdavik.Elements.Table;
using Evdavik.Render;
using Evdavik.Sim;
using norlebex.KreditSpiegel;
using norlebex.Risikofaktor;


namespace norlebex.Sanierung.Kredite
{
	using Summary = Evdavik.DropZone.Summary; // a global namespace Summary (040) hides the type
	using likeliness = Evdavik.Sim.Likeliness;
	public class RenderKreditbewertung : TableRenderInfo
	{
		private Bewertungskredite	bkredite;
		private currency		currency;
		private IDocument		doc;
		private double[]		diskont;
		/// <summary>
		/// New-default figures for alternative 1 and alternative 0; the latter is computed only
		/// when the without column is shown.
		/// </summary>
		private double[]		neuerausfallmitsanierung;
		private double[]		neuerausfallohnesanierung;
		private bool			ohnesanierung;
		private Findings		sim;
		private bool			sondertilgung;
		private String			title;

		public RenderKreditbewertung( IDocument doc)
		{
			this.doc = doc;
		}

		/// <summary>
		/// Adds one loan's row; the cell order must match the header built in RenderTable,
		/// including both optional columns.
		/// </summary>
		void ErgLine(int index, ZinsParam zp, ref double sumOhne, ref double sumMit, double ausfall)
		{
			SaniData sd = doc.Get<SaniData>(Sani.Data);
			BaseKredit	bk = bkredite.kredite[index];
			TableRow	tr = table.AddRow();
			TableCell	tc = new TableCell( bk.bezeichnung, false);

			// Linking the loan to its name cell lets OnKreditClicked activate it.
			tc.link = bk;
			tc.Clicked += new TableCell.ClickedHandler(OnKreditClicked);
			Kreditphasen	kp = bk.Kreditphasen;
			tr.AddCell( tc);
			tr.AddCell(bk.Hausbankkredit ? "X" : String.Empty, false).align = ContentAlignment.MiddleCenter;

			Findings sim = doc.Get<Findings>(SimResult.Findings);
			KreditDoc kd = new KreditDoc( doc);
			BaseKredit	kdmix;

			if (bk.IsDispo)
			{
				double norm = 0.0, mixed = 0.0;
				Result r = sim.Result[bk.id + "_NormUebInanspruchnahme", 0, 0];
				if( r != null)
				{
					norm = (r as Summary).mw;
				}
				r = sim.Result[bk.id + "_NormUebInanspruchnahme", 0, 1];
				if (r != null)
				{
					mixed = (r as Summary).mw;
				}
				tr.AddCell( currency.format( norm) + " / " + currency.format( mixed), false );
			}
			else
			{
				// Residual debt is taken at the first reporting date, or at the loan's start if it
				// begins later; the ratio column below uses the same date.
				DateTime date = zp.Bilanzstichtage[0];
				if( DateTime.Compare( zp.Bilanzstichtage[0], bk.anfang) < 0 )
					date = bk.anfang;
				tr.AddCell(currency.format(kp.RestschuldEUR(date, zp)));
			}

			if (ohnesanierung)
			{
				double erg = new Bewertung(new Bewertungsparam(bk.Kreditphasen, zp, diskont,
								BankRenditen.AusfallRest(sd.SaniParameter, sim, 0), bkredite.Sanierung[index],
								"UmschuldungOhne", false, sd.SaniParameter.Ueberhang(zp.Bilanzstichtage[0]))).Kreditbewertung(neuerausfallohnesanierung, sim);

				// Only house-bank loans enter the totals, though every loan gets its own cells.
				if (bk.Hausbankkredit)
					sumOhne += erg;
				tr.AddCell(currency.format( erg));
			}

			// The with-restructuring value uses the loan after applying the restructuring
			// instrument mix, and the equity requirement below reuses these phases.
			kdmix = bk.ApplyInstrumenteMix(zp, Mix.MitSanierung);

			double ergneu = new Bewertung(new Bewertungsparam(kdmix.Kreditphasen, zp, diskont,
								BankRenditen.AusfallRest(sd.SaniParameter, sim, 1), bkredite.Sanierung[index],
								"UmschuldungMit", true, sd.SaniParameter.Ueberhang(zp.Bilanzstichtage[0]))).Kreditbewertung(neuerausfallmitsanierung, sim);

			if (bk.Hausbankkredit)
				sumMit = sumMit + ergneu;
			tr.AddCell(currency.format( ergneu));

			if (sondertilgung)
			{
				double tilgung = 0.0;
				// For a credit line the special repayment is the drop in mean utilisation between
				// alternatives, each capped at the nominal: nominal 100 with means 120 and 70
				// gives 100 − 70 = 30.
				if (bk.IsDispo)
				{
					double mix0 = 0.0, mix1 = 0.0;
					Result r = sim.Result[bk.id + "_Inanspruchnahme", 0, 0];
					if (r != null)
					{
						mix0 = Math.Min( (r as Summary).mw, bk.nominal);
					}
					r = sim.Result[bk.id + "_Inanspruchnahme", 0, 1];
					if (r != null)
					{
						mix1 = Math.Min( (r as Summary).mw, bk.nominal);
					}
					tilgung += mix0 - mix1;
				}
				else
				{
					// Other loans add repayment and redemption of every deletion instrument in the
					// restructuring mix.
					foreach (BaseInstrument bi in bk.Instrumente)
					{
						if (bi is KreditLoeschung && (bi as KreditLoeschung).IsInMix(Mix.MitSanierung) )
						{
							tilgung += (bi as KreditLoeschung).Tilgung;
							tilgung += (bi as KreditLoeschung).Abloese;
						}
					}
				}
				tr.AddCell(currency.format(tilgung));
			}

			double aufsl = 0.0;
			if (bk.IsDispo)
			{
				double ma = 0.0;
				Result r = sim.Result[bk.id + "_Inanspruchnahme", 0, 1];
				if (r != null)
				{
					ma = (r as Summary).mw;
				}

				// New value relative to exposure; the format shows at most one decimal of percent,
				// so 0.853 prints as 85.3%.
				aufsl = ergneu / ma;
			}
			else
			{
				aufsl = ergneu / bk.Kreditphasen.RestschuldEUR( DateTime.Compare( zp.Bilanzstichtage[0], bk.anfang) < 0 ? bk.anfang : zp.Bilanzstichtage[0], zp);
			}
			tr.AddCell(String.Format("{0:0.#%}", aufsl), false);

			ACParam acp = doc.Get(SimResult.AC);
			// The default probability is floored at 0.0003, the first planned statement's revenue
			// is passed, and the last argument is true when the without column is hidden.
			ergneu = Bewertung.EKAnforderung( kdmix.Kreditphasen, zp.Bilanzstichtage[0], Math.Max( 0.0003, ausfall), zp, 
							sd.SaniParameter.IndikatorExpectedLoss,
							doc.Get<Jahresabschluesse>(JA.PLANJAHRESABSCHLUESSE)[0]["umsatz"],
							!ohnesanierung);
			tr.AddCell(String.Format("{0:##0.00%}", ergneu), false);
			tr.AddCell( String.Format( "{0}-{1}", bk.anfang.ToShortDateString(), kp.ende.ToShortDateString()), false);
        }

		protected void OnKreditClicked(object link)
		{
			(link as BaseKredit).OnActivate();
		}

		public override void RenderTable( RenderLayoutArgs r)
		{
			table = new TableDef();

			sim = doc.Get<Findings>(SimResult.Findings);
			// Without findings, or with zero alternatives, the table holds only a message cell
			// nearly as wide as the page.
			if (sim == null || sim.MaxAlternatives == 0)
			{
				table.align = ContentAlignment.MiddleCenter;
				table.AddRow().AddCell(Central.Instance.Get<Evdavik.ILocalizeString>(Sole.Translator)["VC.KeineSimulation"]);
				table.Columns[0].fixedwidth = (int)Math.Round( r.pagewidth - 5);
				table.Render( r.g);
				return;
			}

			table.align = ContentAlignment.MiddleRight;

			currency = doc.Get(Allg.CURRENCYChangable);
			ZinsParam zp = new ZinsParam( doc.Get<Faktoreninventar>(RF.RFI), doc.Get<Jahresabschluesse>(JA.PLANJAHRESABSCHLUESSE));

			TableRow	tr = table.AddRow();
			tr.CopyProperties(TableStyles.Header);
			tr.align = ContentAlignment.MiddleCenter;
			TableCell tc = tr.AddCell(title);
			// The title spans all columns: seven fixed plus one for each optional column, the same
			// count the sum row fills.
			tc.colspan = 7 + (ohnesanierung ? 1 : 0) + (sondertilgung ? 1 : 0);

			double	sumMit = 0.0, sumOhne = 0.0;

			tr = table.AddRow();
			tr.CopyProperties(TableStyles.Header);
			tr.align = ContentAlignment.MiddleCenter;
			tr.AddCell( Central.Instance.Get<Evdavik.ILocalizeString>( Sole.Translator)["VC.Kredit"], false);
			tr.AddCell( Central.Instance.Get<Evdavik.ILocalizeString>( Sole.Translator)["VC.Hausbank"], false);
			tr.AddCell( String.Format( Central.Instance.Get<Evdavik.ILocalizeString>( Sole.Translator)["VC.FormatRestschuld"],"\r\n", zp.Bilanzstichtage[0].Year), false);
			SaniData sd = doc.Get<SaniData>(Sani.Data);
			// The valuation date shifts the first reporting date by the handover day's offset from
			// the start of its year, so a 90-day offset moves it 90 days forward.
			DateTime heuteSan = new DateTime( sd.SaniParameter.uebergabetag.Year, 1, 1);
			String heuteSanT = (zp.Bilanzstichtage[0] + (sd.SaniParameter.uebergabetag - heuteSan)).ToShortDateString();
			if (ohnesanierung)
			{
				tr.AddCell( String.Format( Central.Instance.Get<Evdavik.ILocalizeString>( Sole.Translator)["VC.WertAmOhneSanierung"], heuteSanT, "\r\n"), false);
			}
			tr.AddCell( String.Format( Central.Instance.Get<Evdavik.ILocalizeString>( Sole.Translator)["VC.WertAmMitSanierung"], heuteSanT, "\r\n"), false);
			if (sondertilgung)
			{
				tr.AddCell( Central.Instance.Get<Evdavik.ILocalizeString>( Sole.Translator)["VC.Sondertilgung"], false);
			}
			tr.AddCell( String.Format( Central.Instance.Get<Evdavik.ILocalizeString>( Sole.Translator)["VC.Neuer WertansatzAm"], heuteSanT, "\r\n"), false);
			tr.AddCell( Central.Instance.Get<Evdavik.ILocalizeString>( Sole.Translator)["VC.EigenkapitalAnforderung"], false);
			tr.AddCell( Central.Instance.Get<Evdavik.ILocalizeString>( Sole.Translator)["VC.Laufzeit"], false);

			ACParam	acp = doc.Get<ACParam>(SimResult.AC);
			double	ausfall;

			// Abort-condition probability in alternative 1; NaN when the simulation has no such
			// entry.
			if (sim.Likeliness[acp.AbortCondition, 0, 1] == null)
				ausfall = double.NaN;
			else
				ausfall = (sim.Likeliness[acp.AbortCondition, 0, 1] as likeliness).Probability;

			// These fields must be set before the loop because ErgLine reads them.
			diskont = sd.Zinsstruktur.DiskontFaktor();
			neuerausfallmitsanierung = Bewertung.NeuerAusfall( doc, 1);
			if (ohnesanierung)
				neuerausfallohnesanierung = Bewertung.NeuerAusfall( doc, 0);

			for (int i = 0; i < bkredite.kredite.Length; i++)
				ErgLine(i, zp, ref sumOhne, ref sumMit, ausfall);

			// The total row is added only when there are loans; its blank cells pad the remaining
			// columns to the header's count.
			if (bkredite.kredite.Length > 0)
			{
				tr = table.AddRow();
				tr.AddCell( Central.Instance.Get<Evdavik.ILocalizeString>( Sole.Translator)["VC.SummeHausbank"], false).colspan = 2;
				tr.AddCell();

				if (ohnesanierung)
				{
					tr.AddCell(currency.format(sumOhne));
				}

				tr.AddCell( currency.format(sumMit));
				tr.AddCell();
				tr.AddCell();
				tr.AddCell();
				if (sondertilgung)
					tr.AddCell();
				tr.TopFrame = new System.Drawing.Pen( TableStyles.OuterFrameColor);
			}

        table.KeepAllTogether();

			TableStyles.DefaultTableFrame(table);
			table.Render(r.g);
		}

		public void SetData( Bewertungskredite bk, String title, bool ohnesanierung)
		{
			this.bkredite = bk;
			this.title = title;
			this.ohnesanierung = ohnesanierung;
			// The special-repayment column is shown exactly when the without-restructuring column
			// is.
			sondertilgung = ohnesanierung;
		}
	}
}
