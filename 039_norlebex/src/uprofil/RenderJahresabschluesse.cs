/*
 * Renders a table that compares year-end closings line by line from a list of configured report
 * lines. SetData supplies the years and the currency. RenderTable looks up the industry benchmark
 * from the company size and industry, sets the column span, and runs CreateContent. CreateContent
 * writes a title row, then an adjustment notice, then one row per remaining line. Each data row
 * holds a label, one value cell per year, an optional growth cell, and an optional benchmark value
 * with its relative deviation. The shared TemplateFormatter carries the last formatted value from
 * one cell to the next; the growth and colouring logic depend on that.
 */
using System;
using teldarel.data;
using Evdavik.Elements.Table;
using Evdavik.Render;
using Evdavik.Properties;
using Evdavik.Aggr;
using Evdavik.Services;
using System.Drawing;
using teldarel.uprofil.data;
using Evdavik.Aggr.Charts;
//using Evdavik.Aggr.Reports.LayoutWrapper;
using JAConfig = teldarel.data.JAConfig;

namespace norlebex.uprofil
{
	public class RenderJahresabschluesse : TableRenderInfo
	{
		public bool WithBenchmark { get; set; } = true;
		public bool WithDelta { get; set; } = true;
		protected JDoc m_doc;
		protected Branchenkennzahl branche;
		protected Branchengroesse bg;
		/// <summary>
		/// Columns for the label, each year and the delta cell; AddTitleRow adds 2 more when
		/// benchmark columns are present.
		/// </summary>
		protected int m_span;
		protected JAConfig.ReportLine[] m_lines;
		protected TemplateFormatter m_TemplateFormatter;

		public RenderJahresabschluesse(JAConfig.ReportLine[] lines)
		{
			ForcePageBreakBefore = true;
			m_TemplateFormatter = new TemplateFormatter() { currency = new teldarel.common.currency() };
			m_lines = lines;
		}

		public static void AddBereinigungHinweis(bool BereinigungIMM, TableDef table, int span, bool addemptyline = false)
		{
			if (!BereinigungIMM)
			{
				TableCell idcell = table.AddRow().AddCell(Evdavik.Central.Instance.Translator()["FR.IMM.Deactivated"], false);
				idcell.colspan = span;
				idcell.italic = true;
				idcell.textcolor = Color.Red;
				idcell.align = System.Drawing.ContentAlignment.MiddleCenter;
				if (addemptyline)
					table.AddRow().AddCell(" ", false).colspan = span;
			}
		}

		public void AddBereinigungHinweis(JAConfig.ReportLine kl, PropertyTemplate template)
		{
			// Shows kl.formatstring as a red, centred note spanning all columns when the first
			// year's manager parameter BereinigungIMM is false.
			if (!(m_doc.jahre[0] as Jahresabschluss).JAManager.param.get_ItemObject<bool>("BereinigungIMM"))
			{
				TableCell idcell = table.AddRow().AddCell(kl.formatstring, false);
				idcell.colspan = m_span;
				idcell.italic = true;
				idcell.textcolor = Color.Red;
				idcell.align = System.Drawing.ContentAlignment.MiddleCenter;
			}
		}

		protected virtual void AddCell(TableRow row, PropertyProvider j, JAConfig.ReportLine kl, ref double current, ref double vorjahr)
		{
			m_TemplateFormatter.year = j;
			// Before formatting this year, lastvalue still holds the value formatted for the
			// previous cell. After the loop, vorjahr therefore holds the second-to-last year and
			// current holds the last year.
			vorjahr = m_TemplateFormatter.cf.lastvalue;
			string text = FormatLine(kl, "{0}", 'V');
			TableCell idcell = row.AddCell(text, true);
			if (m_TemplateFormatter.cf.lastvalue < 0)
				idcell.textcolor = Color.Red;
			current = m_TemplateFormatter.cf.lastvalue;
			PropertyProvider rdoc = m_doc.CompareTo(j);
			string membername;
			// Colours the cell only when a comparison provider exists and the value differs.
			// Normally the higher value is pink and the lower value is light green; a reversed
			// quantile level swaps the two colours.
			if (rdoc != null && j[membername = kl.formatcontent1] != rdoc[membername])
			{
				PropertyValueTemplate vtmpl = Evdavik.Central.Instance.GlobalTemplates().isttemplate.SourceTemplate.GetTemplate(kl.formatcontent1);
				bool quantilniveauumkehr = false;
				if (vtmpl != null)
					quantilniveauumkehr = Evdavik.Aggr.Tools.TemplateAttributes.ReverseQuantilNiveau(vtmpl);
				if (j[kl.formatcontent1] >= rdoc[kl.formatcontent1])
					idcell.brush = quantilniveauumkehr ? Brushes.LightGreen : Brushes.Pink;
				else
					idcell.brush = quantilniveauumkehr ? Brushes.Pink : Brushes.LightGreen;
			}
		}

		protected virtual void AddDeltaCell(TableRow row, double current, double vorjahr)
		{
			if (!double.IsNaN(current) & !double.IsNaN(vorjahr) & vorjahr != 0 && Math.Sign(current) == Math.Sign(vorjahr))
			{
				// Annualised growth over the gap between the last two years, for example 121 after
				// 100 with a gap of 2 gives 1.21^0.5-1 = +10.0%. Cells with NaN, a zero base or a
				// sign change stay empty.
				double delta = current != vorjahr ? Math.Pow(current / vorjahr, (1d / m_doc.AbstandLetzteZweiJahre)) - 1 : 0;
				if (delta >= 0)
					row.AddCell(delta.ToString("+0.0%"), false);
				else
				{
					var dcell = row.AddCell(delta.ToString("0.0%"), false);
					dcell.textcolor = Color.Red;
				}
			}
			else
				row.AddCell(string.Empty, false);
		}

		protected virtual void AddRow(JAConfig.ReportLine kl, PropertyTemplate template)
		{
			TableCell idcell;
			double vorjahr = 0;
			double current = 0;
			TableRow row = table.AddRow();
			row.keeptogether = kl.keeptogether;
			if (!string.IsNullOrEmpty(kl.style))
			{
				var style = StyleCollection.Get[kl.style];
				if (style != null)
					row.CopyProperties(style);
			}
			m_TemplateFormatter.tmpl = template;
			// Empty lines, or lines without a first format argument, become one full-width text
			// cell holding the raw format string.
			if (!kl.empty && !string.IsNullOrEmpty(kl.formatcontent1))
			{
				string text = FormatLine(kl, kl.formatstring, 'L');
				idcell = row.AddCell(text, false);
				idcell.align = System.Drawing.ContentAlignment.MiddleLeft;
				if (!kl.spanall)
				{
					var jahresabschluesse = Jahresabschluesse();
					if (string.IsNullOrEmpty(kl.formatcontent1))
						row.AddCell(string.Empty, false).colspan = (m_span - 1);
					else
					{
						for (int i = 0; i < jahresabschluesse.Length; i++)
							AddCell(row, jahresabschluesse[i], kl, ref current, ref vorjahr);
						if (WithDelta && jahresabschluesse.Length > 1)
							AddDeltaCell(row, current, vorjahr);
						if (WithBenchmark && branche != null)
						{
							if (!kl.withbenchmark || (branche.Template.GetTemplate(kl.formatcontent1) == null))
								row.AddCell(string.Empty, false).colspan = 2;
							else
							{
								m_TemplateFormatter.year = branche;
								// The benchmark reuses vorjahr. The deviation is
								// current/benchmark-1, so 12 against a benchmark of 10 shows
								// +20.0%.
								text = FormatLine(kl, "{0}", 'V');
								idcell = row.AddCell(text, false);
								vorjahr = m_TemplateFormatter.cf.lastvalue;
								if (vorjahr < 0)
									idcell.textcolor = Color.Red;
								if (!double.IsNaN(vorjahr) && vorjahr != 0)
								{
									vorjahr = current / vorjahr - 1;
									if (vorjahr >= 0)
										row.AddCell(vorjahr.ToString("+0.0%"), false);
									else
									{
										idcell = row.AddCell(vorjahr.ToString("0.0%"), false);
										idcell.textcolor = Color.Red;
									}
								}
								else
									row.AddCell(string.Empty, false);
							}
						}
						OnRowCustom(row, kl, template);
					}
				}
				else
					idcell.colspan = m_span;
			}
			else
			{
				idcell = row.AddCell(kl.formatstring, false);
				idcell.colspan = m_span;
				idcell.align = System.Drawing.ContentAlignment.MiddleLeft;
			}
		}

		protected virtual void AddTitleCell(PropertyProvider j, TableRow row)
		{
			row.AddCell(j.get_ItemObject<string>("bezeichnung"), false).align = System.Drawing.ContentAlignment.MiddleCenter;
		}

		protected virtual void AddTitleDeltaCell(PropertyProvider j, TableRow row)
		{
			// The delta heading uses the last year's name.
			row.AddCell($"Δ {j.get_ItemObject<string>("bezeichnung")}\r\n in % p.a.", false);
		}

		protected virtual void AddTitleRow(JAConfig.ReportLine kl, PropertyTemplate template)
		{
			TableRow row = table.AddRow();
			row.keeptogether = kl.keeptogether;
			if (!string.IsNullOrEmpty(kl.style))
			{
				var style = StyleCollection.Get[kl.style];
				if (style != null)
					row.CopyProperties(style);
			}

			m_TemplateFormatter.tmpl = template;
			if (!kl.empty)
			{
				string text = FormatLine(kl, kl.formatstring, 'L');
				row.AddCell(text, false).align = System.Drawing.ContentAlignment.MiddleLeft;
			}
			else
				row.AddCell(" ", false).colspan = table.Columns.count;

			int lastindex = Jahresabschluesse().Length - 1;
			for (int i = 0; i <= lastindex; i = unchecked(i + 1))
				AddTitleCell(Jahresabschluesse()[i], row);
			if (WithDelta && Jahresabschluesse().Length > 1)
				AddTitleDeltaCell(Jahresabschluesse()[Jahresabschluesse().Length - 1], row);
			if (WithBenchmark)
			{
				// Benchmark columns widen m_span here. That is why the title row must be written
				// before any data row uses m_span as a colspan.
				if (!kl.withbenchmark || branche == null)
					row.AddCell().colspan = 2;
				else
				{
					row.AddCell("Benchmark\r\n" + bg.name, false).align = System.Drawing.ContentAlignment.MiddleCenter;
					row.AddCell("Δ", false).align = System.Drawing.ContentAlignment.MiddleCenter;
					m_span = unchecked(m_span + 2);
				}
			}
		}

		protected virtual void CreateContent()
		{
			if (m_lines != null)
			{
				var template = (PropertyTemplate)m_doc.jahre[0].Template;
				if (m_lines.Length < 2)
					throw new InvalidOperationException("Report muss mindestens 3 Zeilen haben");
				AddTitleRow(m_lines[0], template);
				AddBereinigungHinweis(m_lines[1], template);

				for (int i = 2; i < m_lines.Length; i++)
				{
					try
					{
						AddRow(m_lines[i], template);
					}
					catch (Exception ex)
					{
						// A failing line is reported and skipped, and the remaining lines still
						// render.
						Evdavik.Central.Instance.ErrorHandler().ReportError(new InvalidOperationException($"Error in JA-Report {m_lines[0].formatcontent1} Zeile {i}: {ex}", ex));
					}
				}
			}
		}

		protected string FormatLine(JAConfig.ReportLine kl, string formatstring, char defaultflag)
		{
			// 'L' formats labels and 'V' formats values. The result is null for an empty format
			// string or when formatting fails; the error is reported.
			m_TemplateFormatter.cf.defaultformatter = defaultflag.ToString();
			try
			{
				if (string.IsNullOrEmpty(formatstring))
					return null;
				else
					return string.Format(m_TemplateFormatter, formatstring, kl.formatcontent1, kl.formatcontent2, kl.formatcontent3);
			}
			catch (Exception ex)
			{
				Evdavik.Central.Instance.ErrorHandler().ReportError(new InvalidOperationException("Reportline " + kl.formatcontent1 + ", FormatString=" + kl.formatstring, ex));
			}
			return null;
		}

		public virtual PropertyProvider[] Jahresabschluesse()
		{
			return m_doc.jahre ?? throw new ArgumentNullException("RenderJahresabschluss-data");
		}

		protected virtual void OnRowCustom(TableRow row, JAConfig.ReportLine kl, PropertyTemplate template)
		{
		}

		public override void RenderTable(RenderLayoutArgs r)
		{
			table = new TableDef();
			table.CopyProperties(TableStyles.Regular);
			table.align = System.Drawing.ContentAlignment.TopRight;
			table.CellPadding = 1;

			bg = norlebex.Unternehmen.AllgExtension.bkz.groesse(m_doc.groesse);
			if (bg != null)
				branche = bg.branche(m_doc.branche);
			m_span = Jahresabschluesse().Length + 1 + (WithDelta ? 1 : 0);
			CreateContent();
			table.Columns[0].maxwidth = 380;
			table.Render(r.g);
		}

		public virtual void SetData(JDoc doc)
		{
			m_doc = doc;
			m_TemplateFormatter.currency = doc.currency;
			// Reports with more than five years switch to landscape.
			if (Jahresabschluesse()?.Length > 5)
				Landscape = true;
		}
	}
}
