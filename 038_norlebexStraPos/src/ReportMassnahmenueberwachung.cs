/*
 * Report node for measure monitoring. It wraps one measure-monitoring renderer in a paragraph.
 * Once a document is set, it reads the strategy inventory stored under the config-file key and
 * passes it to that renderer.
 */
using System.Windows.Forms;
using Infrastructure=Evdavik.Infrastructure;
using In2=Evdavik.Infrastructure.Attributes;
using Documents=Evdavik.Documents;
using cd=Evdavik.Render;
using cp=Evdavik.Elements;
using cs=Evdavik;
using cn=Evdavik.Nodes;
using norlebex.StraPos;
using Evdavik.Render;

namespace norlebex.StraPos
{
  [In2.Node("Massnahmenueberwachung","Maßnahmenüberwachung")]
  public class ReportMassnahmenueberwachung : cn.PrintableRenderedNode
  {
    private string m_configfile = "NORLEBEX.Strategien";
		//========================================================================
		public ReportMassnahmenueberwachung()
		{
		}
    [In2.NodeSwitch("ConfigFile")]
    public string ConfigFile
    {
      get{return m_configfile;}
      // Null or empty values are ignored, so the default name stays in place.
      set{if(!string.IsNullOrEmpty(value)) m_configfile=value;}
    }
		private Strategien Config => Katalog.Strategien(ConfigFile);
    private Documents.FastWrap<Strategieinventar> si;

    //========================================================================
    public override cd.Paragraph CreateRenderInfo(bool printing)
    {
      // The printing flag does not change what is created.
      return new Paragraph(new RenderMassnahmeueberwachung(), this);
    }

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
      (ri[0] as RenderMassnahmeueberwachung).SetData
        (si.Content[ConfigFile]);
    }
  }
}
