/*
 * Builds a landscape table that recommends measures for each risk. For every legend entry whose
 * relevance reaches the level stored under RI.Expert, it lists the risk's preventive and reactive
 * measures and marks those that match a catalogue measure. It then adds the catalogue measures the
 * risk lacks. SetData, called from SetDocument with a fresh RDoc and Legende, must run before
 * RenderTable, which reads both m_data and unt.
 */
using System.Collections.Generic;
using System.Linq;
using Evdavik.Elements.Table;
using Evdavik;
using Evdavik.Documents;
// using Evdavik.Element;
using Evdavik.GlobalRes;
using Evdavik.Aggr;
using Evdavik.Infrastructure.Attributes;
// using Evdavik.Infrastructure.Interfaces.Global;
using Evdavik.Render;
using Evdavik.Sim;
// using Evdavik.Infrastructure.Aggr;
using Evdavik.Services;
using teldarel.data;

namespace norlebex.Risiken
{
    /// <summary>
    /// Expertenvorschlag
    /// </summary>
    [ReportAttribute("Expert","Expertenempfehlung")]
    public class RenderExpert: TableRenderInfo, IRenderDocument
    {
    	public RenderExpert()
    	{
			Landscape=true;
    	}
    	private IReadOnlyList<RisikoLegende> m_data;
    	
    	/// <summary>
    	/// Compares bezeichnung_x against the measures of the catalogue risk found for r. An empty
    	/// bezeichnung_x never matches, and a risk without a catalogue entry or without measures
    	/// gives false.
    	/// </summary>
    	public bool IsKatalogMassnahme(Risiko r, Massnahme m)
    	{
    		Katalogrisiko kr = Evdavik.Central.Instance.Catalog().RisikoKategorien().FromKatalog(r);
			if(kr!=null && kr.massnahmen!=null)
			{
				foreach (KatalogMassnahme item in kr.massnahmen) {
					if(m.bezeichnung_x!="" && m.bezeichnung_x==item.bezeichnung_x) return true;
				}
			}
			return false;
    	}
    	
		private RDoc unt;
		
		public void SetData (IReadOnlyList<RisikoLegende> data, RDoc unt)
		{
			m_data = data;
			this.unt = unt;
		}
		
    	/// <summary>
    	/// The cast relies on RenderTable storing the Risiko as the cell's link.
    	/// </summary>
    	protected void OnRiskClicked(object link)
    	{
    		(link as Risiko).OnActivate(0);
    	}
    	
    	protected void OnRiskKategoryClicked(object link)
    	{
    		(link as Risikokategorie).OnActivate();
    	}

        /// <summary>
        /// One block per risk: the measures it has (marked when they come from the catalogue),
        /// then the catalogue's measures it does not have yet, as recommendation. The risk and
        /// category cells open their pages.
        /// </summary>
        public override void RenderTable(RenderLayoutArgs r)
        {
            table = new TableDef();
            var t = Evdavik.Central.Instance.Translator();
            TableRow row = table.AddRow(new TableRow());
            row.CopyProperties(TableStyles.Title);
            // The title spans all five columns.
            row.AddCell(t["Expert.Report"]).colspan = 5;
            row = table.AddRow();
            row.CopyProperties(TableStyles.Header);
            foreach (var h in new[] { "Nr.", "Risiko", "Kategorie", "Maßnahme", "Katalog" }) row.AddCell(h);
            // the risks whose relevance reaches the level chosen on the options page "Experten"
            foreach (var l in (m_data ?? new RisikoLegende[0]).Where(l => l.relevanz >= unt.doc.Get(RI.Expert)))
            {
                row = table.AddRow();
                row.AddCell(l.nr.ToString());
                var risk = row.AddCell(l.risk.bezeichnung());
                risk.link = l.risk;
                risk.Clicked += OnRiskClicked;
                // Without a category, the risk's own cat text is shown and no click handler is
                // attached, because the link is null.
                var kat = row.AddCell(l.kategorie?.bezeichnung ?? l.risk.cat);
                kat.link = l.kategorie;
                if (l.kategorie != null) kat.Clicked += OnRiskKategoryClicked;
                // Preventive measures come before reactive ones. The list is also used below to
                // leave out catalogue measures the risk already has.
                var massnahmen = l.risk.praeventiv.Cast<Massnahme>().Concat(l.risk.reaktiv).ToList();
                bool first = true;
                foreach (var m in massnahmen)
                {
                    // The first measure shares the risk's row. Each later one gets a new row with
                    // three empty cells, so it sits under Maßnahme.
                    if (!first) { row = table.AddRow(); row.AddCell(); row.AddCell(); row.AddCell(); }
                    row.AddCell(m.bezeichnung);
                    row.AddCell(IsKatalogMassnahme(l.risk, m) ? "x" : "");
                    first = false;
                }
                var kr = Evdavik.Central.Instance.Catalog().RisikoKategorien().FromKatalog(l.risk);
                // A catalogue measure counts as present when any existing measure has the same
                // bezeichnung_x.
                foreach (var km in (kr?.massnahmen ?? new KatalogMassnahme[0]).Where(km => !massnahmen.Any(m => m.bezeichnung_x == km.bezeichnung_x)))
                {
                    if (!first) { row = table.AddRow(); row.AddCell(); row.AddCell(); row.AddCell(); }
                    row.AddCell(km.bezeichnung_x).italic = true;
                    row.AddCell(t["Expert.Empfohlen"]);
                    first = false;
                }
                // A risk with neither measures nor recommendations still gets two empty cells, so
                // its row has five.
                if (first) { row.AddCell(); row.AddCell(); }
            }
            TableStyles.DefaultTableFrame(table);
            table.Render(r.g);
            // The table is widened to the page width, rounded to an int, only after it is
            // rendered.
            table.usefullwidth(r.g, System.Convert.ToInt32(System.Math.Round(r.pagewidth)));
        }

        void IRenderDocument.SetDocument(IDocument doc)
        {
			RDoc unt = new RDoc(doc);
	        Legende legende = new Legende(unt);
			SetData(legende.legende,unt);
        }
        
	}
}
