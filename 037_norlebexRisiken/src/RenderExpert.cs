using System.Collections.Generic;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Element;
using Evdavik.GlobalRes;
using Evdavik.Aggr;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Infrastructure.Interfaces.Global;
using Evdavik.Render;
using Evdavik.Sim;
using Evdavik.Infrastructure.Aggr;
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
			// This report is always laid out in landscape.
			Landscape=true;
    	}
    	private IReadOnlyList<RisikoLegende> m_data;
    	
    	/// <summary>
    	/// A measure counts as a catalog measure when its designation equals that of a measure in
    	/// the risk's catalog entry. An empty designation never matches, and a risk with no catalog
    	/// entry or no catalog measures gives false.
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
    	/// The link is expected to be a Risiko, which is activated with argument 0.
    	/// </summary>
    	protected void OnRiskClicked(object link)
    	{
    		(link as Risiko).OnActivate(0);
    	}
    	
    	protected void OnRiskKategoryClicked(object link)
    	{
    		(link as Risikokategorie).OnActivate();
    	}

        void IRenderDocument.SetDocument(IDocument doc)
        {
			// The legend built from the document provides the rows for the table.
			RDoc unt = new RDoc(doc);
	        Legende legende = new Legende(unt);
			SetData(legende.legende,unt);
        }
        
	}
}
