/*
 * Shows the balance-sheet rating ratios per year through the base year-end report, with a closing
 * row of rating grades. The static constructor builds the line list once, shared by all instances.
 * The instance constructor hands that list to the base with deltas switched off, and
 * AdditionalRows appends the grade row.
 */
using teldarel.data;
using Evdavik;
using Evdavik.Elements.Table;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.FinanzNav
{
    public class RenderFinanzkennzahlenrating : norlebex.uprofil.RenderIstJahresabschluss
    {
        protected static JAConfig.ReportLine[] flines;

        static RenderFinanzkennzahlenrating()
        {
            JAConfig.TableReportInfo ri = new JAConfig.TableReportInfo();
            ri.AddLine(new JAConfig.ReportLine(JAConfig.ReportLine.flags.empty));
            ri.AddLine(new JAConfig.ReportLine(JAConfig.ReportLine.flags.empty));
            ri.AddLine(new JAConfig.ReportLine("Eigenmittelquote3", "{0}", true));
            ri.AddLine(new JAConfig.ReportLine("UVS", "{0}", true));
            ri.AddLine(new JAConfig.ReportLine("KRU", "{0}", true));
            ri.AddLine(new JAConfig.ReportLine("EBITDA4", "{0}", true));
            ri.AddLine(new JAConfig.ReportLine("Zinsdeckung", "{0}", true));
            ri.AddLine(new JAConfig.ReportLine("Unternehmensrentabilitaet3", "{0}", true));
            ri.AddLine(new JAConfig.ReportLine("Finanzrating", "{0}", true));
            flines = ri.lines;
        }

        public RenderFinanzkennzahlenrating() : base(flines)
        {
            WithDelta = false;
            this.title = "Bilanzrating";
        }

        protected override void AdditionalRows(TableDef table)
        {
            TableRow row = new TableRow();
            row.AddCell("Rating");
            // One cell per year, in the same order as Jahresabschluesse(), each holding the grade
            // IKRating assigns to that year.
            IKRating.IKRating ikr = FNExtension.IKRating();
            for (int i = 0; i < Jahresabschluesse().Length; i++)
                row.AddCell(ikr.RatingStufe(Jahresabschluesse()[i]));
            table.AddRow(row);
        }
    }
}
