/*
 * Renders a printable table that explains both maximum credit amounts for the first plan
 * statement. SetData binds the plan statements, the Kreditrahmen member and the currency of a
 * document, and it must run before RenderTable, which reads all three through the private
 * properties. The left three columns list each asset position with its amount and weight, the
 * right three list the earnings figures, and a closing row shows each weighted sum.
 */
using System.Drawing;
using System.Reflection;
using Microsoft.VisualBasic.CompilerServices;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Elements.Table;
using Evdavik.Formatting;
using Evdavik.Render;
using Evdavik.Services;
using Evdavik.Aggr;
using teldarel.data;

namespace teldarel.KRahmen
{
    public class ReportKreditrahmen : TableRenderInfo
    {
        private FastWrap<Jahresabschluesse> m_pl;
        private FastWrap<Kreditrahmen> m_kr;
        private FastWrap<INumberConvertible<double>> m_currency;

        private INumberConvertible<double> currency
        {
            get
            {
                return m_currency.Content;
            }
        }

        private Kreditrahmen kr
        {
            get
            {
                return m_kr.Content;
            }
        }

        private Jahresabschluss pl
        {
            get
            {
                // This is always the first plan statement; RenderTable checks the count before any
                // row reads it.
                return m_pl.Content[0];
            }
        }

        private TableRow ErgLine(string member)
        {
            TableRow row = table.AddRow();
            
            ErgLine1(row, member, member);

            // The dark blue right frame on the third cell separates the security half from the
            // earnings half.
            row.cells[row.cells.Count - 1].RightFrame = Pens.DarkBlue;

            return row;
        }

        /// <summary>
        /// member is the Jahresabschluss position, and krmember is the weight field looked up
        /// case-insensitively; a missing field throws.
        /// </summary>
        private void ErgLine1(TableRow row, string member, string krmember)
        {
            _GlobalTemplates.GlobalTemplates(Central.Instance).isttemplate.SourceTemplate.GetTemplate(member);

            row.AddCell(CulturePositionLabel.GetLabel(member), false);
            row.AddCell(currency.Format(pl[member]), false).align = ContentAlignment.MiddleRight;
            // Weights print as percentages, so 0.75 becomes 75% and 0.125 becomes 12.5%; the
            // case-insensitive lookup lets wertpapiereUV reach the field wertpapiereuv.
            row.AddCell(Conversions.ToDouble(kr.GetType().GetField(krmember, BindingFlags.Public | BindingFlags.Instance | BindingFlags.IgnoreCase).GetValue(kr)).ToString("0.#%"), false).align = ContentAlignment.MiddleRight;
        }

        public override void RenderTable(RenderLayoutArgs r)
        {
            table = new TableDef()
            {
                align = ContentAlignment.TopLeft
            };

            Evdavik.ILocalizeString loc = _CentralServices.Translator(Central.Instance);

            TableRow header = table.AddRow();
            header.CopyProperties(TableStyles.Title);
            header.align = ContentAlignment.MiddleCenter;
            // Six columns in total: three per half, matching the header spans below.
            header.AddCell(loc["KR.heading"], false).colspan = 6;

            header = table.AddRow();
            header.CopyProperties(TableStyles.Header);
            header.AddCell(loc["KR.Sicherheit"], false).colspan = 3;
            header.AddCell(loc["KR.Verschuldung"], false).colspan = 3;

            // Without plan statements only the two header rows are drawn.
            if (m_pl.Content.Count == 0)
            {
                TableStyles.DefaultTableFrame(table);
                table.Render(r.g);
                return;
            }

            // The first three rows pair an asset with an earnings figure; the earnings weights are
            // read from fields named EBIT, FCF and gewinn.
            TableRow row = ErgLine("mobileSA");
            ErgLine1(row, "EBIT", "EBIT");
            row = ErgLine("immobileSA");
            ErgLine1(row, "freecashflow", "FCF");
            row = ErgLine("andereAnlagen");
            ErgLine1(row, "Jahresueberschuss", "gewinn");
            // Rows without an earnings partner fill the right half with one empty three-column
            // cell to keep the grid aligned.
            ErgLine("geleisteteAnzahlungenSA").AddCell().colspan = 3;
            ErgLine("forderungen").AddCell().colspan = 3;
            ErgLine("vorratsvermoegen").AddCell().colspan = 3;
            ErgLine("wertpapiereUV").AddCell().colspan = 3;
            ErgLine("liquideMittel").AddCell().colspan = 3;

            TableRow erg = table.AddRow();            
            erg.AddCell(loc["KR.Kreditrahmen.Max"], false).colspan = 2;
            // Totals are the unclamped sums, so they can differ from the template functions when a
            // sum is negative.
            erg.AddCell(currency.Format(kr.Sicherheit(pl)), false).align = ContentAlignment.MiddleRight;
            erg.cells[erg.cells.Count - 1].RightFrame = Pens.DarkBlue;
            erg.AddCell(loc["KR.Kreditrahmen.Max"], false).colspan = 2;
            erg.AddCell(currency.Format(kr.Verschuldung(pl)), false).align = ContentAlignment.MiddleRight;

            TableStyles.DefaultTableFrame(table);
            table.Render(r.g);
        }

        public void SetData(IDocument doc)
        {
            m_pl = JA.PLANJAHRESABSCHLUESSE.Wrap(doc);
            m_kr = new FastWrap<Kreditrahmen>(doc, KR.Kreditrahmen);
            m_currency = Allg.CURRENCY.Wrap(doc);
        }

    }

}
