/*
 * Shows the risk inventory as a printable table and places cockpit parts side by side. Each column
 * pairs a name, a label, a grouping flag and a text function that turns a shared cell argument and
 * one legend row into a cell string. Columns picks the user's checked columns in definition order.
 * RenderTable builds a new table on each call from an optional title, a header and one row per
 * filtered legend entry. SetData must run first, or the table has only its header.
 * CockpitRenderInfo gives each part the width left by earlier parts and draws each part to the
 * right of the one before.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Commands;
using Evdavik.Elements.Table;
using Evdavik.Render;
using teldarel.data;

namespace norlebex.Risiken
{
    /// <summary>A column whose cells are computed from an argument and a data row.</summary>
    public class GenericColumnDefinition<TArg, TData> : ColumnDefinition
    {
        public GenericColumnDefinition(string name, object label, bool cangroup) : base(name, label, cangroup) { }
        /// <summary>The cell text of one row.</summary>
        public Func<TArg, TData, string> Text { get; set; }
        /// <summary>
        /// A missing Text function, or one that returns null, gives an empty string, so no cell is
        /// ever null.
        /// </summary>
        public string GetText(TArg arg, TData data) => Text?.Invoke(arg, data) ?? string.Empty;
    }

    /// <summary>
    /// The risk inventory as a table: one row per risk of the legend (numbered as in the risk
    /// matrix), with the columns the user checked in the table settings (all when none).
    /// </summary>
    public class RenderRisikoBericht : TableRenderInfo
    {
        /// <summary>
        /// The order of this array is the order in which columns are shown, whatever order the
        /// user's checked names are in.
        /// </summary>
        public static readonly Evdavik.Commands.ColumnCollection ColumnDefinitions = new Evdavik.Commands.ColumnCollection(StringComparer.OrdinalIgnoreCase, new ColumnDefinition[]
        {
            Col("Nr", "Nr.", (a, r) => r.nr.ToString()),
            Col("Titel", "Risiko", (a, r) => r.risk.bezeichnung()),
            Col("Kategorie", "Kategorie", (a, r) => r.kategorie?.bezeichnung ?? r.risk.cat, true),
            Col("Feld", "Risikofeld", (a, r) => r.risk.feld, true),
            Col("Verantwortlich", "Verantwortlich", (a, r) => r.risk.owner, true),
            Col("Relevanz", "Relevanz", (a, r) => r.risk.Relevanz.IsValid5 ? r.risk.Relevanz.Value.ToString() : "", true),
            Col("EW", "Erwartungswert", (a, r) => a.currency?.Format(r.ew) ?? r.ew.ToString("N0")),
            Col("HSW", "Höchstschaden", (a, r) => a.currency?.Format(r.hsw) ?? r.hsw.ToString("N0")),
            new RColumnDefinition("Massnahmen", "Maßnahmen", false) { IsMassnahme = true, Text = (a, r) => r.risk.HandhabungsText() },
            Col("Versicherung.Ist", "Versicherung Ist", (a, r) => Versicherung(a, r)?.Ist.DisplayText() ?? ""),
            Col("Versicherung.Soll", "Versicherung Soll", (a, r) => Versicherung(a, r)?.Soll.DisplayText() ?? ""),
            Col("Versicherung.SollIstVergleich", "Soll/Ist-Vergleich", (a, r) => { var v = Versicherung(a, r); return v == null ? "" : Vergleich(v.Soll, v.Ist).DisplayText(); }),
        });

        private static RColumnDefinition Col(string name, string label, Func<RisikoCellArg, RisikoLegende, string> text, bool cangroup = false)
            => new RColumnDefinition(name, label, cangroup) { Text = text };

        /// <summary>The first insurance a preventive measure of the risk names.</summary>
        private static teldarel.data.Versicherung Versicherung(RisikoCellArg a, RisikoLegende r)
        {
            // Returns null when there is no document or no insurances member. Otherwise it looks
            // only at preventive measures of the insurance kind and skips IDs that resolve to no
            // insurance.
            var vs = a.doc?.Get(RI.Versicherungen);
            return vs == null ? null : r.risk.praeventiv.Where(m => m.Art == Massnahme.ArtVersicherung).Select(m => vs.ByID(m.versicherung)).FirstOrDefault(v => v != null);
        }

        /// <summary>Compares the wanted (Soll) with the actual (Ist) cover.</summary>
        public static VersicherungSollIstVergleich Vergleich(VersicherungSoll soll, VersicherungIst ist)
        {
            // If either side is empty, the result is empty and the switch is not reached.
            if (soll == VersicherungSoll.leer || ist == VersicherungIst.leer) return VersicherungSollIstVergleich.leer;
            // Example: Soll versichern with Ist InPlanung counts as planned, so the result is
            // AktuelleDeckungslücke.
            bool versichert = ist == VersicherungIst.vorhanden, geplant = ist == VersicherungIst.InEinführung || ist == VersicherungIst.InPlanung;
            switch (soll)
            {
                case VersicherungSoll.versichern:
                    return versichert ? VersicherungSollIstVergleich.Übereinstimmung : geplant ? VersicherungSollIstVergleich.AktuelleDeckungslücke : VersicherungSollIstVergleich.Decklungslücke;
                case VersicherungSoll.selbsttragen:
                    return versichert ? VersicherungSollIstVergleich.Überversicherung : geplant ? VersicherungSollIstVergleich.ZukünftigÜberdeckung : VersicherungSollIstVergleich.Übereinstimmung;
                default:
                    // For any other Soll value, cover that exists or is planned means the risk
                    // costs need checking, and no cover is a gap.
                    return versichert || geplant ? VersicherungSollIstVergleich.RisikokostenPrüfen : VersicherungSollIstVergleich.Decklungslücke;
            }
        }

        public string Titel { get; set; }
        /// <summary>Rows shown; all when null.</summary>
        public Func<RisikoLegende, bool> Filter { get; set; }
        /// <summary>The filter is fixed by the report and not replaced by the user's filter.</summary>
        public bool LockFilter { get; set; }

        protected RDoc m_data;
        protected Evdavik.Commands.UserSettings m_user;

        public void SetData(RDoc data, Evdavik.Commands.UserSettings user)
        {
            m_data = data;
            m_user = user;
        }

        /// <summary>The checked columns of the settings in their defined order; all when none are set.</summary>
        public IEnumerable<RColumnDefinition> Columns
        {
            get
            {
                var names = m_user?.checkedcolumns;
                // A null or empty selection means all columns. ToList runs the name lookup once,
                // so the Contains calls below do not repeat it.
                var cols = names == null || names.Length == 0 ? ColumnDefinitions : ColumnDefinitions.ColumnsByName(names).ToList().AsEnumerable();
                // Filtering the master list instead of returning cols keeps the defined column
                // order.
                var ordered = ColumnDefinitions.Where(c => cols.Contains(c));
                return ordered.OfType<RColumnDefinition>();
            }
        }

        /// <summary>The rows of the table: the legend's risks passing the filter.</summary>
        public IEnumerable<RisikoLegende> Rows => m_data == null ? Enumerable.Empty<RisikoLegende>() : new Legende(m_data).legende.Where(r => Filter == null || Filter(r));

        public override void RenderTable(RenderLayoutArgs r)
        {
            table = new TableDef();
            var cols = Columns.ToArray();
            // All rows share one argument object, and its rl is overwritten for each row, so a
            // text function must not keep it beyond its call.
            var arg = new RisikoCellArg(this, m_data?.currency, m_data?.doc);
            TableRow row;
            if (!string.IsNullOrEmpty(Titel))
            {
                row = table.AddRow(new TableRow());
                row.CopyProperties(TableStyles.Title);
                // The span is at least 1, even when no column matches the checked names.
                row.AddCell(Titel).colspan = Math.Max(1, cols.Length);
            }
            row = table.AddRow();
            row.CopyProperties(TableStyles.Header);
            foreach (var c in cols) row.AddCell(c.label?.ToString() ?? c.name);
            foreach (var rl in Rows)
            {
                row = table.AddRow();
                arg.rl = rl;
                foreach (var c in cols) row.AddCell(c.GetText(arg, rl));
            }
            TableStyles.DefaultTableFrame(table);
            table.Render(r.g);
            table.usefullwidth(r.g, Convert.ToInt32(Math.Round(r.pagewidth)));
        }
    }

    /// <summary>
    /// The cockpit row of the risk cockpit: its parts (key figures, result distribution) side by
    /// side.
    /// </summary>
    public class CockpitRenderInfo : RenderInfo
    {
        protected readonly RenderInfo[] m_parts;
        /// <summary>
        /// A null array becomes an empty one, so size, render and Draw need no null check.
        /// </summary>
        public CockpitRenderInfo(RenderInfo[] parts) { m_parts = parts ?? new RenderInfo[0]; }

        /// <summary>Hands the document to the parts that show document data.</summary>
        public void setdata(RDoc data)
        {
            // Parts that do not take a document are skipped. data itself must not be null, because
            // data.doc is read.
            foreach (var p in m_parts.OfType<IRenderDocument>()) p.SetDocument(data.doc);
        }

        /// <summary>
        /// The width is the sum of the part widths and the height is the tallest part. With no
        /// parts the height is 0 instead of calling Max on an empty sequence.
        /// </summary>
        public override SizeF size => new SizeF(m_parts.Sum(p => p.size.Width), m_parts.Length == 0 ? 0 : m_parts.Max(p => p.size.Height));

        public override void render(RenderLayoutArgs r)
        {
            // Example: on a 600-wide page, a first part 250 wide leaves 350 for the second. Max
            // keeps the width at least 1 once earlier parts use up the page.
            float rest = r.pagewidth;
            foreach (var p in m_parts)
            {
                p.render(new RenderLayoutArgs(r.g, Math.Max(1, rest), r.firstpageheight, r.defaultpageheight, r.printing, r.landscape));
                rest -= p.size.Width;
            }
        }

        public override void Draw(Graphics g, int page, bool print)
        {
            // Saving and restoring the graphics state stops the translations below from affecting
            // whatever is drawn after the cockpit.
            var state = g.Save();
            foreach (var p in m_parts)
            {
                p.Draw(g, page, print);
                // Moving the origin right by this part's width makes the next part draw beside it,
                // because each part draws at the origin.
                g.TranslateTransform(p.size.Width, 0);
            }
            g.Restore(state);
        }
    }
}
