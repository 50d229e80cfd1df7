/*
 * Tree node for one strategy group. It builds a child node per dimension and keeps those children
 * in step with the group's insert and delete events. It creates its editing form on first request
 * and copies the comment between form and group. Selecting a dimension in the form's panel selects
 * the matching tree node, and SetData passes the group and catalogue to the heading renderer.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using cp=Evdavik.Elements;
using cs=Evdavik;
using cn=Evdavik.Nodes;
using Evdavik.Render;

namespace norlebex.StraPos
{
  public class ReportStrategieGruppeNode : cn.PrintableNode, IRendering
  {
    public StrategieGroupInventar gruppe { get; private set; }

    private forms.StrategieGruppe form=null;
    private readonly StrategieGruppe cat;
    private readonly Strategieinventar si;
    private readonly Strategien Config;
    //========================================================================
    public ReportStrategieGruppeNode(cs.Documents.IDocument doc,
      StrategieGroupInventar data, StrategieGruppe str, Strategieinventar si, Strategien config)
      : base(str.bezeichnung, 14, doc)
    {
      Config = config;
      cat = str;
      gruppe = data;
      this.si = si;
      // Each dimension present at construction becomes a child node.
      foreach(var r in gruppe.dimensionen)
        Nodes.Add(new StrategieNode(doc, r, 0, null, gruppe, si));
      helppage = helppage;

      // The group holds these handlers from here on, so later inserts and deletes reach this
      // node's children.
      data.RiskInsert += InsertRisk;
      data.RiskDelete += DeleteRisk;
    }

    //========================================================================
    public override Control control()
    {
      // The form is built once and reused, and the select handler is attached only at that point.
      if(form == null)
      {
        form = new forms.StrategieGruppe(gruppe, cat);
        form.Panel1.DimensionSelect += OnDimensionSelect;
      }
      return form;
    }

    //========================================================================
    public void DeleteRisk(StrategieDimension risk)
    {
      // Stops searching straight after removal, then refreshes the panel.
      foreach (StrategieNode node in Nodes)
        if (node.str == risk)
        {
          Nodes.Remove(node);
          break;
        }
      // When no form exists yet, nothing is refreshed.
      form?.InitPanel();
    }

    //========================================================================
    public override void FromForm()
    {
      // Form and group exchange only the comment, and only once the form exists.
      if(form != null)
        gruppe.comment = form.Comment.Text;
    }
    
    //========================================================================
    public override string heading()
    {
      // The heading is the translated prefix, a space, then the category name.
      return Central.Instance.Translator()["SPos.GroupHeading"] + " " + cat.bezeichnung;
    }

    //========================================================================
    public void InsertRisk(StrategieDimension str)
    {
      // New dimensions are appended at the end of the child list.
      this.Nodes.Add(new StrategieNode(m_document, str, 0, this, gruppe, si));
      this.form?.InitPanel();
    }

    //========================================================================
    private void OnDimensionSelect(StrategieDimension risk, int index)
    {
      // Index 0 selects the dimension's own node; any other index selects its child at index − 1,
      // so 2 picks node.Nodes[1]. The loop does not stop at a match.
      foreach (StrategieNode node in Nodes)
        if (node.str == risk)
          TreeView.SelectedNode = index != 0 ? node.Nodes[index - 1] : node;
    }

    //========================================================================
    public void SetData(Paragraph ri)
    {
      (ri[0] as RenderStrategieGruppe).SetData(gruppe, Config);
    }

    //========================================================================
    public override void ToForm()
    {
      if(form != null)
        form.Comment.Text = gruppe.comment;
    }
  }
}
