/*
 * Builds the same ratio table as RenderFinanzkennzahlenrating, but with EBITDA4Kehr in place of
 * EBITDA4 and no third ReportLine argument. The line list is built once statically, and a row of
 * rating grades is appended per year.
 */
using teldarel.data;
using Evdavik;
using Evdavik.Elements.Table;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.FinanzNav
{
    public class ReportIKRating : norlebex.uprofil.RenderIstJahresabschluss
    {
        protected static JAConfig.ReportLine[] flines;

        static ReportIKRating()
        {
            JAConfig.TableReportInfo ri = new JAConfig.TableReportInfo();
            ri.AddLine(new JAConfig.ReportLine(JAConfig.ReportLine.flags.empty));
            ri.AddLine(new JAConfig.ReportLine(JAConfig.ReportLine.flags.empty));
            ri.AddLine(new JAConfig.ReportLine("Eigenmittelquote3", "{0}"));
            ri.AddLine(new JAConfig.ReportLine("UVS", "{0}"));
            ri.AddLine(new JAConfig.ReportLine("KRU", "{0}"));
            ri.AddLine(new JAConfig.ReportLine("EBITDA4Kehr", "{0}"));
            ri.AddLine(new JAConfig.ReportLine("Zinsdeckung", "{0}"));
            ri.AddLine(new JAConfig.ReportLine("Unternehmensrentabilitaet3", "{0}"));
            ri.AddLine(new JAConfig.ReportLine("Finanzrating", "{0}"));
            flines = ri.lines;
        }

        /// <summary>
        /// Replaces whatever lines the base constructor installed with the static list, while
        /// leaving WithDelta and the title untouched.
        /// </summary>
        public ReportIKRating()
        {
            m_ReportLines.Clear();
            m_ReportLines.AddRange(flines);
        }

        protected override void AdditionalRows(TableDef table)
        {
            TableRow row = new TableRow();
            row.AddCell("Rating");
            // One grade per year, in Jahresabschluesse() order.
            IKRating.IKRating ikr = FNExtension.IKRating();
            for (int i = 0; i < Jahresabschluesse().Length; i++)
                row.AddCell(ikr.RatingStufe(Jahresabschluesse()[i]));
            table.AddRow(row);
        }
    }
}
