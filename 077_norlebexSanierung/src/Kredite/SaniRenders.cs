/*
 * Builds printable report tables for a restructuring case from simulation results held in the
 * document. The transfer-price table sums the valuation of house-bank credits before restructuring
 * and adds the bank's mean value change. The returns table shows each party's mean return, mean
 * value change and simulated probabilities. Two report nodes create their renderers in a fixed
 * order and then feed them data by the same positions, so the two lists must stay aligned. Each
 * table falls back to a single message row when there are no findings or zero alternatives. The
 * result-value classes push a pulled value into a copy callback on each Update.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Evdavik;
using Evdavik.BaseData;
using Evdavik.Documents;
using Evdavik.Render;
using norlebex.Sanierung;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
// using norlebex.Sanierung.Massnahmen;
using Evdavik.Aggr;
// using Evdavik.Aggr._Browsable;
// using norlebex.Sanierung.Support;
using norlebex.KreditSpiegel;
using Evdavik.Elements.Table;
using Evdavik.Infrastructure;
using static Evdavik.Aggr.InstrumentenBuendel;
using Evdavik.Sim;
using norlebex.Risikofaktor;
// using Evdavik.BaseData.Bearers;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Evdavik.DropZone;
// using norlebex.KreditSpiegel.Renders;
using System.Linq;
using Evdavik.Algebra;
// using Evdavik.Element;
// using norlebex.KreditSpiegel.Risiken;
using teldarel.MJPlanung;
// using teldarel.GDI;
using teldarel.common;
using teldarel.data;
// using UWert;
// using norlebex.Sanierung.Util;
// using norlebex.Risiken.Renders;
// using norlebex.Risiken.Engine;
// using norlebex.Risiken.Elements;
// using norlebex.Sanierung.Renditen;

namespace norlebex.Sanierung.Kredite
{
	using Likeliness = Evdavik.Sim.Likeliness;
	using likeliness = Evdavik.Sim.Likeliness;
	/// <summary>
	/// Renders a three-row transfer-price table. SetData must be called before RenderTable because
	/// the credit list is read there.
	/// </summary>
	public class RenderTransferpreis : TableRenderInfo
	{
		/// <summary>
		/// Sanierung must have at least as many entries as kredite, since RenderTable reads both by
		/// the same index.
		/// </summary>
		private norlebex.KreditSpiegel.Bewertungskredite bkredite;
		private Evdavik.Documents.IDocument doc;

		private string title;

		public RenderTransferpreis(Evdavik.Documents.IDocument doc)
			: base()
		{
			this.doc = doc;
		}

		protected void OnKreditClicked(object link)
		{
			((BaseKredit)link).OnActivate();
		}

		/// <summary>
		/// Rows are built top to bottom: a header spanning both columns, the pre-restructuring
		/// value, the bank's mean value change and the framed transfer price. The table is then
		/// kept together and drawn.
		/// </summary>
		public override void RenderTable(RenderLayoutArgs r)
		{
			table = new TableDef() { };

			base.table.align = ContentAlignment.MiddleRight;
			var sim = doc.Get<Findings>(SimResult.Findings);
			// Without findings, or with zero alternatives, only a message row spanning nearly the
			// page width is drawn and nothing else is computed.
			if (sim == null || sim.MaxAlternatives == 0)
			{
				base.table.align = ContentAlignment.MiddleCenter;
				TableRow r1 = table.AddRow();
				r1.AddCell(Central.Instance.Get<ILocalizeString>(Sole.Translator)["VC.KeineSimulation"], false);
				table.Columns[0].fixedwidth = (int)Math.Round(r.pagewidth - 5);
				table.Render(r.g);
				return;
			}

			currency currency = doc.Get<currency>(Allg.CURRENCY);
			ZinsParam zp = new ZinsParam(doc.Get<Faktoreninventar>(RF.RFI), doc.Get<Jahresabschluesse>(JA.PLANJAHRESABSCHLUESSE));

			TableRow r2 = table.AddRow();
			r2.CopyProperties(TableStyles.Header);
			r2.align = ContentAlignment.MiddleCenter;
			// title
			r2.AddCell(Central.Instance.Get<ILocalizeString>(Sole.Translator)["VC.Transferpreisberechnung"], false).colspan = 2;

			BankRenditen br = new BankRenditen(doc);
			var kdoc = new KreditDoc(doc);
			var sd = doc.Get<SaniData>(Sani.Data);

			// Hausbankkredite vor der Sanierung
			double ppre = 0;
			double[] df = sd.Zinsstruktur.DiskontFaktor();
			double ausfall = BankRenditen.AusfallRest(sd.SaniParameter, sim, 0);
			double[] niro = Bewertung.NeuerAusfall(doc, 0);
			// Only house-bank credits add to the pre-restructuring value. Each is valued under the
			// UmschuldungOhne setting, using the discount factors, remaining default and
			// new-default values computed once above the loop.
			for (int kn = 0; kn < bkredite.kredite.Length; kn++)
			{
				BaseKredit k = bkredite.kredite[kn];
				if (k.Hausbankkredit)
				{
					Bewertungsparam p = new Bewertungsparam(k.Kreditphasen, zp, df, ausfall, bkredite.Sanierung[kn], "UmschuldungOhne", false, sd.SaniParameter.Ueberhang(zp.Bilanzstichtage[0]));

					ppre += new Bewertung(p).Kreditbewertung(niro, sim);
				}
			}

			TableRow r3 = table.AddRow();
			r3.AddCell(Central.Instance.Get<ILocalizeString>(Sole.Translator)["VC.BarwertHausbankkrediteVorSanierung"], false);
			r3.AddCell(currency.format(ppre), false);

			TableRow r4 = table.AddRow();
			r4.AddCell(Central.Instance.Get<ILocalizeString>(Sole.Translator)["VC.MittelwertWertaenderungBank"], false);
			r4.AddCell(currency.format(br.WertaenderungBank()), false);

			TableRow r5 = table.AddRow();
			r5.AddCell(Central.Instance.Get<ILocalizeString>(Sole.Translator)["VC.Transferpreis"], false);
			r5.TopFrame = new Pen(TableStyles.OuterFrameColor);
			// The transfer price is the pre-restructuring value plus the bank's mean value change;
			// for example, 800,000 plus -50,000 gives 750,000.
			r5.AddCell(currency.format(ppre + br.WertaenderungBank()), false);

			table.KeepAllTogether();

			TableStyles.DefaultTableFrame(table);

			table.Render(r.g);
		}

		public void SetData(Bewertungskredite bk, string title)
		{
			bkredite = bk;
			this.title = title;
		}


	}

	/// <summary>
	/// Report of credit valuations: three valuation tables for regular, restructuring and combined
	/// credits, followed by the transfer-price table.
	/// </summary>
	[NodeAttribute("SANIKREDITBEWERTUNG", "Sanierung Kreditbewertung")]
	public class ReportKreditbewertungNode : PrintableRenderedNode
	{
		protected SaniDocument doc;

		// regulaere Kredite
		protected FastWrap<Kreditinventar> ki;
		// alle kombinierten Kredite
		protected FastWrap<Kreditinventar> kki;

		// alle Sanierungskredite
		protected FastWrap<Kreditinventar> ski;

		/// <summary>
		/// Renderinfo erzeugen
		/// </summary>
		/// <returns>die Renderinfo
		/// </returns>

		public override Paragraph CreateRenderInfo(bool printing)
		{
			// This order fixes the indexes that SetData casts to, so inserting or reordering a
			// renderer would make those casts fail.
			return new Paragraph(new RenderInfo[] { new RenderKreditbewertung(m_document), new RenderKreditbewertung(m_document), new RenderKreditbewertung(m_document), new RenderTransferpreis(m_document) }, this);
		}

		/// <summary>
		/// Rebuilds the document wrapper and the three inventory wrappers whenever the document
		/// changes. The restructuring and combined inventories are looked up by string key rather
		/// than through a key object.
		/// </summary>
		protected override void OnSetDocument()
		{
			base.OnSetDocument();
			
				doc = new SaniDocument(m_document);
			
			ki = KS.Kredite.Wrap(m_document);
			ski = new FastWrap<Kreditinventar>(m_document, "NORLEBEX.SaniKredite");
			kki = new FastWrap<Kreditinventar>(m_document, "NORLEBEX.KombiKredite");
		}
		/// <summary>
		/// Renderinfo die den Inhalt enthaelt mit den Daten befuellen
		/// </summary>
		/// <param name="ri"></param>

		public override void SetData(Paragraph ri)
		{
			// Both the combined table and the transfer-price table are passed the count of regular
			// credits alongside their credit array.
			var tr = Central.Instance.Get<ILocalizeString>(Sole.Translator);
			((RenderKreditbewertung)ri[0]).SetData(new Bewertungskredite(ki.Content, false), tr["VC.Kreditspiegel"], true);
			((RenderKreditbewertung)ri[1]).SetData(new Bewertungskredite(ski.Content, true), tr["VC.Sanierungskredite"], false);
			((RenderKreditbewertung)ri[2]).SetData(new Bewertungskredite(kki.Content.kredite, ki.Content.kredite.Length), tr["VC.KombinierterKreditspiegel"], false);
			((RenderTransferpreis)ri[3]).SetData(new Bewertungskredite(ki.Content.kredite, ki.Content.kredite.Length), tr["VC.Transferpreis"]);
		}
	}




	/// <summary>
	/// Ausgabe der Bewertung Risikokennzahlen
	/// </summary>

	public class RenderRenditen : TableRenderInfo
	{
		/// <summary>
		/// Set through SetData; RenderTable throws if it is still null.
		/// </summary>
		private SaniDocument data;

		/// <summary>
		/// Rows are a header, optional debug rows, then one row each for the new investor, the
		/// former owners and the bank.
		/// </summary>
		public override void RenderTable(RenderLayoutArgs r)
		{
			if (data == null)
			{
				throw new ArgumentNullException("RenderRisikokennzahlen-data");
			}

			var niveaus = Central.Instance.Get<Evdavik.Framework.Simulation.INiveausRequested>(Evdavik.Framework.Simulation.Sole.NiveausRequested)["cockpit"];

			this.table = new TableDef() { };

			this.table.align = ContentAlignment.TopLeft;
			var sim = data.Sim;

			if (sim == null || sim.MaxAlternatives == 0)
			{
				this.table.align = ContentAlignment.MiddleCenter;
				TableRow r1 = table.AddRow();
				r1.AddCell(Central.Instance.Get<ILocalizeString>(Sole.Translator)["VC.KeineSimulation"], false);
				table.Columns[0].fixedwidth = (int)Math.Round(r.pagewidth - 5);
				table.Render(r.g);
				return;
			}

			TableRow r2 = table.AddRow();
			r2.CopyProperties(TableStyles.Header);
			r2.AddCell(string.Empty, false);
			// Mittelwert Spalte
			r2.AddCell(Central.Instance.Get<ILocalizeString>(Sole.Translator)["VC.MittlereRendite"], false);
			// Mittelwert Spalte
			r2.AddCell(Central.Instance.Get<ILocalizeString>(Sole.Translator)["VC.MittelwertWertveränderung"], false);
			// Likeliness: Probability of negative value developement
			r2.AddCell(Central.Instance.Get<ILocalizeString>(Sole.Translator)["VC.InsolvenzwahrscheinlichkeitDetailplanungsperiode"], false);
			// Likeliness: probability of positive value developement
			r2.AddCell(Central.Instance.Get<ILocalizeString>(Sole.Translator)["VC.WahrscheinlichkeitPositiverWertänderung"], false);
			r2.isheader = true;

			// Debug-only rows dump the restructuring parameters and every simulated mean and
			// probability, with each cell spanning the four value columns.
			if (Debugger.IsDebugging)
			{
				TableRow r1 = table.AddRow();
				r1.AddCell(Central.Instance.Get<ILocalizeString>(Sole.Translator)["VC.SaniParameter"], false);
				r1.AddCell(DumpObject.ObjectToString(data.sp), false).colspan = 4;
				r1 = table.AddRow();
				r1.AddCell(Central.Instance.Get<ILocalizeString>(Sole.Translator)["VC.SimulationsMittelwerte"], false);
				List<string> ll = new List<string>();
				if (sim != null)
				{
					foreach (Result ri in sim.Result)
					{
						ll.Add(string.Format("{0}={1}", ri.Name, ri.mw));
					}
				}
				r1.AddCell(string.Join("\r\n", ll.ToArray()), false).colspan = 4;
				r1 = table.AddRow();
				r1.AddCell(Central.Instance.Get<ILocalizeString>(Sole.Translator)["VC.SimulationsWahrscheinlichkeiten"], false);
				ll.Clear();
				if (sim != null)
				{
					foreach (Likeliness ri in sim.Likeliness)
					{
						ll.Add(string.Format("{0}={1:0.##%}", ri.Name, ri.Probability));
					}
				}
				r1.AddCell(string.Join("\r\n", ll.ToArray()), false).colspan = 4;
			}

			ACParam acp = data.doc.Get<ACParam>(SimResult.AC);
			string abbruchwk;
			// The abort probability is taken from the last simulated period. If that entry is
			// missing the string stays empty, which later also blanks the bank's return cells.
			if (sim.Likeliness[acp.AbortCondition, sim.MaxPeriods - 1, 1] != null)
			{ abbruchwk = string.Format("{0:0.0%}", ((likeliness)sim.Likeliness[acp.AbortCondition, sim.MaxPeriods - 1, 1]).Probability); }
			else
			{ abbruchwk = string.Empty; }
			TableRow row = table.AddRow();
			row.AddCell(Central.Instance.Get<ILocalizeString>(Sole.Translator)["VC.NeuInvestor"], false);
			if (sim.Result["WertaenderungInvestor"] == null)
			{
				row.AddCell(string.Empty, false);
				row.AddCell(string.Empty, false);
			}
			else
			{
				double rend;
				// Investor return is the mean value change over the investor's equity
				// contribution; for example, 50,000 / 200,000 gives 25.0%. A zero or negative
				// contribution yields 0 instead of a division.
				if (this.data.sp.EKZInvestor > 0)
				{
					rend = ((Result)sim.Result["WertaenderungInvestor"]).mw / this.data.sp.EKZInvestor;
				}
				else
				{
					rend = 0;
				}

				TableCell c;
				c = row.AddCell(string.Format("{0:0.0%}", rend), false);
				c.align = ContentAlignment.MiddleRight;
				c = row.AddCell(this.data.currency.format(((Result)sim.Result["WertaenderungInvestor"]).mw), false);
				c.align = ContentAlignment.MiddleRight;
			}

			row.AddCell(abbruchwk, false).align = ContentAlignment.MiddleRight;
			if (sim.Likeliness["VerbesserungInvestor"] == null)
			{
				TableCell c1 = row.AddCell(string.Empty, false);
				c1.align = ContentAlignment.MiddleRight;
			}
			else
			{
				TableCell c1 = row.AddCell(string.Format("{0:0.0%}", ((likeliness)sim.Likeliness["VerbesserungInvestor"]).Probability), false);
				c1.align = ContentAlignment.MiddleRight;
			}

			row = table.AddRow();
			row.AddCell(Central.Instance.Get<ILocalizeString>(Sole.Translator)["VC.AltEigentümer"], false);
			if (sim.Result["WertaenderungAlteigentuemer"] == null)
			{
				row.AddCell(string.Empty, false);
				row.AddCell(string.Empty, false);
			}
			else
			{
				double unternehmenswertOhneSanierung = 0;
				if (sim.Result["UnternehmenswertOhneSanierung"] != null)
				{ unternehmenswertOhneSanierung = ((Result)sim.Result["UnternehmenswertOhneSanierung"]).mw; }
				// The divisor is the largest of 1, prior-year equity and company value without
				// restructuring, so it is never below 1; for example, -30,000 over max(1, 100,000,
				// 150,000) gives -20.0%.
				double rend = ((Result)sim.Result["WertaenderungAlteigentuemer"]).mw / Math.Max(Math.Max(1, this.data.vorjahr["eigenkapital"]), unternehmenswertOhneSanierung);
				TableCell c;
				c = row.AddCell(string.Format("{0:0.0%}", rend), false);
				c.align = ContentAlignment.MiddleRight;
				c = row.AddCell(this.data.currency.format(((Result)sim.Result["WertaenderungAlteigentuemer"]).mw), false);
				c.align = ContentAlignment.MiddleRight;
			}

			row.AddCell(abbruchwk, false).align = ContentAlignment.MiddleRight;
			if (sim.Likeliness["VerbesserungAlteigentuemer"] == null)
			{
				TableCell c2 = row.AddCell(string.Empty, false);
				c2.align = ContentAlignment.MiddleRight;
			}
			else
			{
				TableCell c2 = row.AddCell(string.Format("{0:0.0%}", ((likeliness)sim.Likeliness["VerbesserungAlteigentuemer"]).Probability), false);
				c2.align = ContentAlignment.MiddleRight;
			}

			var bren = new BankRenditen(data.doc);

			var rbank = table.AddRow();
			rbank.AddCell(Central.Instance.Get<ILocalizeString>(Sole.Translator)["VC.Bank"], false);

			// Every data row holds five cells to match the five header columns. Here three blanks
			// fill the row when no abort probability was found.
			if (abbruchwk == string.Empty)
			{
				rbank.AddCell(string.Empty, false);
				rbank.AddCell(string.Empty, false);
				rbank.AddCell(string.Empty, false);
			}
			else
			{
				rbank.AddCell(bren.RenditeBank().ToString("0.0%"), false).align=ContentAlignment.MiddleRight;
				rbank.AddCell(data.currency.format(bren.WertaenderungBank()), false).align=ContentAlignment.MiddleRight;
				rbank.AddCell(abbruchwk, false).align=ContentAlignment.MiddleRight;
			}

			// The probability of a positive change is shown even when the other bank cells are
			// blank.
			double wktpv = bren.WktPositiveWertaenderung;
			rbank.AddCell(String.Format("{0:0.0%}", wktpv), false).align=ContentAlignment.MiddleRight;

			TableStyles.DefaultTableFrame(table);

			table.KeepAllTogether();

			table.Render(r.g);

			table.usefullwidth(r.g, (int)Math.Round(r.pagewidth));
		}
		public void SetData(SaniDocument data)
		{
			this.data = data;
		}
	}

	/// <summary>
	/// Report of returns and risk figures. Printable treats it as printable only once a simulation
	/// exists.
	/// </summary>
	[NodeAttribute("SANIBEWERTUNG", "Sanierung Bewertung")]
	public class ReportRisikokennzahlenNode : PrintableRenderedNode
	{
		private SaniDocument data;

		public override Paragraph CreateRenderInfo(bool printing)
		{
			return new Paragraph(new RenderInfo[] { new RenderRenditen(), new RenderRisikoKennzahlen() }, this);
		}

		protected override void OnSetDocument()
		{
			base.OnSetDocument();
			data = new SaniDocument(m_document);
		}

		public override bool Printable([Optional, DefaultParameterValue("")]ref string comment)
		{
			// The caller's comment is overwritten only when no simulation exists and the comment
			// is not null.
			if ((data.Sim == null) && comment != null)
			{
				comment = "noch nicht simuliert";
			}

			return data.Sim != null;
		}

		public override void SetData(Paragraph ri)
		{
			((RenderRenditen)ri[0]).SetData(data);
			((RenderRisikoKennzahlen)ri[1]).SetData(data);
		}
	}

	/// <summary>
	/// Common base that lets values of different types be refreshed through one Update call.
	/// </summary>
	public abstract class ResultValue
	{
		public abstract void Update();
	}

	/// <summary>
	/// Holds the callback that receives the value; derived classes decide where the value comes
	/// from.
	/// </summary>
	public abstract class _ResultValue<T> : ResultValue
	{
		protected CopyValue<T> m_copy;
		protected _ResultValue(CopyValue<T> copy)
		{
			m_copy = copy;
		}
	};

	public class ResultValue<T> : _ResultValue<T>
	{
		private readonly BearVector._uller<T> m_puller;

		public ResultValue(BearVector._uller<T> puller, CopyValue<T> copy)
			: base(copy)
		{
			m_puller = puller;
		}

		/// <summary>
		/// Reads the puller's current Value on every call and hands it to the copy callback, so the
		/// target reflects the latest value only after Update runs.
		/// </summary>
		public override void Update()
		{
			m_copy(m_puller.Value);
		}
	}

}
