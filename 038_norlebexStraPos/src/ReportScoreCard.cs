/*
 * Scorecard report node. Its paragraph holds a summary ScoreCard followed by four RenderScorecard
 * parts keyed "S", "G", "W" and "K", and SetData gives every part the same inventory and
 * catalogue.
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
  [In2.Node("Scorecard","Scorecard")]
  public class ReportScoreCard : cn.PrintableRenderedNode
  {
    private string m_configfile = "NORLEBEX.Strategien";
		//========================================================================
		[In2.NodeSwitch("ConfigFile")]
    public string ConfigFile
    {
      get{return m_configfile;}
      // Null or empty values are ignored, keeping the default name.
      set{if(!string.IsNullOrEmpty(value)) m_configfile=value;}
    }
    //========================================================================
		private Strategien Config => Katalog.Strategien(ConfigFile);
    private Documents.FastWrap<Strategieinventar> si;

    //========================================================================
		public override cd.Paragraph CreateRenderInfo(bool printing) => new cd.Paragraph(new cd.RenderInfo[]{new ScoreCard(), new RenderScorecard("S",false), new RenderScorecard("G",false),new RenderScorecard("W",false),new RenderScorecard("K",false)}, this);

    //========================================================================
		protected override void OnSetDocument()
    {
      base.OnSetDocument();
      // Must precede SetData, which reads si without a check.
      si=new Documents.FastWrap<Strategieinventar>(m_document, "NORLEBEX.SI");
    }

    //========================================================================
		public override void SetData(cd.Paragraph ri)
    {
      // The inventory is fetched once and shared, while Config repeats its catalogue lookup for
      // each of the five calls. Indices 0 to 4 below must match the order of the parts built in
      // CreateRenderInfo, or the casts yield null.
      Strategieinventar inv=si.Content[ConfigFile];
      (ri[0] as ScoreCard).SetData(inv, Config);
      (ri[1] as RenderScorecard).SetData(inv, Config);
      (ri[2] as RenderScorecard).SetData(inv, Config);
      (ri[3] as RenderScorecard).SetData(inv, Config);
      (ri[4] as RenderScorecard).SetData(inv, Config);
    }
  }
}
