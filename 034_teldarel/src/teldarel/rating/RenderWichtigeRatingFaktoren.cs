/*
 * Finds which single rating inputs would lower the probability of default (PoD) and lists them
 * with suggested measures. SetData takes the baseline PoD from a cockpit rating of the document
 * and passes a separate simulation rating to Evaluate. Evaluate nudges one input at a time by -1,
 * records the PoD change and the resulting grade, and undoes the nudge. Only inputs whose change
 * is negative are kept, in three lists sorted from the largest drop down. RenderTable then prints
 * up to five entries per list, so SetData must run before it.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using norlebex.BankBranche;
using norlebex.EP;
using norlebex.gesamtrating;

using teldarel.data;
// using teldarel.data.EP;
using teldarel.data.erfolgspotentiale;
using teldarel.data.erfolgspotentiale.definition;
using teldarel.MJPlanung;

using Evdavik.Aggr;
using Evdavik.Algebra;
// using Evdavik.Aspects;
using Evdavik.BasicApp;
using Evdavik;
using Evdavik.Documents;
// using Evdavik.Documents.DynamicMarkup;
using Evdavik.Render;
using Evdavik.Formatting;
using Evdavik.Services;
using norlebex.Risiken;
using norlebex.uprofil;

using Evdavik.Elements.Table;

namespace teldarel.rating
{
	public class
	RenderWichtigeRatingFaktoren
	: TableRenderInfo, IComparer<RenderWichtigeRatingFaktoren.RatingItem>
	{
		private List<RatingItem> list_br;

		private List<RatingItem> list_fr;

		private List<RatingItem> list_rk;

		private class
		RatingItem
		{
			public string massnahme;
			public string name;
			public float sens;
			public string zeichen;
		}

		public RenderWichtigeRatingFaktoren()
		{
			HorzCenterOnPage = true;
			padding.Bottom = 40;
		}

		/// <summary>
		/// Orders by sens ascending, so the most negative PoD change, the largest improvement,
		/// comes first.
		/// </summary>
		int
		IComparer<RatingItem>.Compare(RatingItem x, RatingItem y)
		{
			if (x.sens < y.sens)
				return -1;
			if (x.sens > y.sens)
				return 1;
			return 0;
		}

		protected void
		Evaluate(float oldPoD, RatingDataSensitivitaetSimulation rd_sim)
		{
			list_fr = new List<RatingItem>();

			RatingItem item;

			var fkr = FinanzratingFunction.rconstants.fkr();
			RatingKennzahl[] kzk = fkr.kennzahlen;

			var resultPositionLabel = DefaultResultLabel.PositionResultLabel(rd_sim.doc.doc);

			for (int n = 0; n < kzk.Length; ++n)
			{
				item = new RatingItem();
				item.name = resultPositionLabel.PositionLabel(kzk[n].member);

				// The nudge is undone before the next ratio so that each delta reflects one ratio
				// only. The grade is read while the nudge is still in effect.
				rd_sim.fkorrektur[n] = -1;
				item.sens = rd_sim.PoD() - oldPoD;

				string val = null;
				item.massnahme = "";

				if (kzk[n].massnahmen != null)
					item.massnahme = string.Join("\r\n", kzk[n].massnahmen);

				item.zeichen = rd_sim.Zeichen(ref val);
				rd_sim.fkorrektur[n] = 0;

				if (item.sens < 0)
					list_fr.Add(item);
			}

			list_fr.Sort(this);

			list_br = new List<RatingItem>();

			var ep = new SafeWrap<Erfolgspotential>(rd_sim.unt.doc, "TELDAREL.EP").Content;

			foreach (var pp in EPExtension.QCDefinition.perspektiven)
			{
				foreach (var ff in pp.fragen)
				{
					item = new RatingItem();
					item.name = ff.titel;

					// Success-potential questions are nudged on the EP content of the document.
					// ResetKorrektur is called after the grade is read and before the next
					// question is nudged.
					ep.Korrektur(ff.nr, -1);
					item.sens = rd_sim.PoD() - oldPoD;

					string val = null;

					item.massnahme = "";

					if (ff.massnahmen != null)
						item.massnahme = string.Join("\r\n", ff.massnahmen);

					item.zeichen = rd_sim.Zeichen(ref val);
					ep.ResetKorrektur();

					if (item.sens < 0)
						list_br.Add(item);
				}
			}

			var rb = rd_sim.unt.doc.Get(UP.Bank);

			foreach (var fb in BankExtension.bankenfragenkatalog.fragen)
			{
				// Only questions for which Korrektur returns true are measured. Bank and industry
				// items carry no massnahme text, and they join the same list as the
				// success-potential items.
				if (rb.Korrektur((int)fb.nr, -1))
				{
					item = new RatingItem()
					{
						name = fb.titel,
						sens = rd_sim.PoD() - oldPoD
					};

					string val = null;
					item.zeichen = rd_sim.Zeichen(ref val);
					rb.ResetKorrektur();

					if (item.sens < 0)
						list_br.Add(item);
				}
			}

			rb = rd_sim.unt.doc.Get(UP.Branche);

			foreach (var fb in BrancheExtension.branchenfragenkatalog.fragen)
			{
				if (rb.Korrektur((int)fb.nr, -1))
				{
					item = new RatingItem()
					{
						name = fb.titel,
						sens = rd_sim.PoD() - oldPoD
					};

					string val = null;
					item.zeichen = rd_sim.Zeichen(ref val);
					rb.ResetKorrektur();

					if (item.sens < 0)
						list_br.Add(item);
				}
			}

			list_br.Sort(this);

			list_rk = new List<RatingItem>();

			// Risks are not nudged through a per-question correction; instead the simulation is
			// switched through korrektby and korrektrisk, and each loop pass points it at the next
			// risk.
			rd_sim.korrektby = -1;

			foreach (var rk in rd_sim.unt.doc.Risikoinventar().Risiken)
			{
				rd_sim.korrektrisk = rk;

				item = new RatingItem()
				{
					name = rk.bezeichnung(),
					sens = rd_sim.PoD() - oldPoD
				};

				string val = null;

				item.zeichen = rd_sim.Zeichen(ref val);

				if (item.sens < 0)
					list_rk.Add(item);
			}

			list_rk.Sort(this);
		}

		/// <summary>Risiko bearbeiten.</summary>
		/// <param name="link">Link auf Risiko.</param>
		protected void
		OnRiskClicked(object link)
		{
			((Risiko)link).OnActivate(0);
		}

		public override void
		RenderTable(RenderLayoutArgs r)
		{
			table = new TableDef();

			var loc = _CentralServices.Translator(Central.Instance);

			var row = table.AddRow();
			var cell = row.AddCell(loc["Sens.Heading"]);
			cell.align = ContentAlignment.MiddleRight;
			// With the RFPOD option, two extra columns show the PoD change and the grade, so
			// section rows span 4 columns instead of 2.
			var colCount = SimOptions.RisikoOptions().RFPOD ? 2 : 0;
			cell.colspan = 2 + colCount;
			cell.CopyProperties(TableStyles.Title);
			cell.fontsize = 14;

			row = table.AddRow();
			row.CopyProperties(TableStyles.Header);
			row.AddCell(loc["Sens.Kriterium"]);
			if (colCount > 0) {
				row.AddCell(loc["Sens.Sens"]);
				row.AddCell(loc["Sens.Rating"]);
			}
			row.AddCell(loc["Sens.Verbesserung"]);

			if (list_fr.Count > 0)
			{
				row = table.AddRow();
				row.bold = true;
				row.align = ContentAlignment.MiddleCenter;
				row.AddCell(loc["Sens.Finanzkennzahlen"]).colspan = 2 + colCount;

				// Shows at most five items: with 7 entries n runs 0 to 4, and with 3 entries it
				// runs 0 to 2.
				for (int n = 0; n <= Math.Min(4, list_fr.Count - 1); ++n)
				{
					row = table.AddRow();
					row.AddCell(list_fr[n].name);
					if (colCount > 0)
					{
						// G3 keeps three significant digits, e.g. -0.001234 prints as -0.00123.
						row.AddCell(list_fr[n].sens.ToString("G3"));
						row.AddCell(list_fr[n].zeichen);
					}
					row.AddCell(list_fr[n].massnahme);
				}
			}

			if (list_br.Count > 0)
			{
				row = table.AddRow();
				row.bold = true;
				row.align = ContentAlignment.MiddleCenter;
				row.AddCell(loc["Sens.EBB"]).colspan = 2 + colCount;

				for (int n = 0; n <= Math.Min(4, list_br.Count - 1); ++n)
				{
					row = table.AddRow();
					row.AddCell(list_br[n].name);
					if (colCount > 0)
					{
						row.AddCell(list_br[n].sens.ToString("G3"));
						row.AddCell(list_br[n].zeichen);
					}
					row.AddCell(list_br[n].massnahme);
				}
			}

			if (list_rk.Count > 0)
			{
				row = table.AddRow();
				row.bold = true;
				row.align = ContentAlignment.MiddleCenter;
				row.AddCell(loc["Sens.Risiken"]).colspan = 2 + colCount;

				for (int n = 0; n <= Math.Min(4, list_rk.Count - 1); ++n)
				{
					row = table.AddRow();
					row.AddCell(list_rk[n].name);
					if (colCount > 0)
					{
						row.AddCell(list_rk[n].sens.ToString("G3"));
						row.AddCell(list_rk[n].zeichen);
					}
					row.AddCell(list_rk[n].massnahme);
				}
			}

			table.Columns[0].maxwidth = 400;

			TableStyles.DefaultTableFrame(table);
			table.Render(r.g);
		}

		public void
		SetData(IDocument data)
		{
			// The cockpit rating supplies the unchanged PoD that every simulated PoD is compared
			// with.
			RatingDataCockpit cockpit = new RatingDataCockpit(data, BaseGesamtRating.CreateGesamtRating());
			Evaluate(cockpit.PoD(), new RatingDataSensitivitaetSimulation(data, BaseGesamtRating.CreateGesamtRating()));
		}
	}
}
