/*
 * Strategy cockpit node. Its paragraph pairs a Soll/Ist renderer with the control-needs table.
 * SetData feeds both from the inventory under the config-file key and the catalogue, and gives the
 * second one the revenue as well.
 */
using System.Windows.Forms;
using Infrastructure=Evdavik.Infrastructure;
using In2=Evdavik.Infrastructure.Attributes;
using cd=Evdavik.Render;
using cp=Evdavik.Elements;
using ce=Evdavik.Elements.Chart;
using cs=Evdavik;
using cn=Evdavik.Nodes;
using Documents=Evdavik.Documents;
using Evdavik.Render;

namespace norlebex.StraPos
{
  [In2.Node("StrategieCockpit","Strategie-Cockpit")]
  public class ReportSollIst : cn.PrintableRenderedNode
  {
    private string m_configfile = "NORLEBEX.Strategien";
		//========================================================================
		[In2.NodeSwitch("ConfigFile")]
    public string ConfigFile
    {
      get {return m_configfile;}
      // Null or empty values are ignored, keeping the default name.
      set{if(!string.IsNullOrEmpty(value)) m_configfile =value;}
    }
    //========================================================================
    private Strategien Config{
    	// The catalogue is looked up on every access, so each use in SetData repeats the lookup.
    	get{return Katalog.Strategien(ConfigFile);}
    }
 		
    private Documents.FastWrap<Strategieinventar> si;

    //========================================================================
    public override cd.Paragraph CreateRenderInfo(bool printing) => new cd.Paragraph(new cd.RenderInfo[] { new RenderSollIst(), new RenderSteuerungsbedarf() }, this);

    //========================================================================
    protected override void OnSetDocument()
    {
      base.OnSetDocument();
      // Must run before SetData, which reads si without a check.
      si=new Documents.FastWrap<Strategieinventar>(m_document, "NORLEBEX.SI");
    }

    //========================================================================
    public override void SetData(cd.Paragraph ri)
    {
      (ri[0] as RenderSollIst).SetData(si.Content[ConfigFile], Config);
      // the revenue of the latest actual year, against which the measures' costs are shown
      (ri[1] as RenderSteuerungsbedarf).SetData(si.Content[ConfigFile], Config, m_document.Get(teldarel.data.JA.ISTJAHRESABSCHLUESSE).letzter()["umsatz"]);
    }
  }
}
