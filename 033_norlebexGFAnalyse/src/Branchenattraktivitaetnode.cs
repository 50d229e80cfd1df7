/*
 * Tree node for the industry-attractiveness questionnaire. It builds one child node per catalogue
 * group and lazily creates a single navigator form. ToForm and FromForm move business fields and
 * industry ratings between the document and that form. The node produces no print output of its
 * own.
 */
using Evdavik;
using Evdavik.Documents;
using Evdavik.Infrastructure;
using Evdavik.Nodes;
using System.Windows.Forms;
using Evdavik.Render;
using Evdavik.Xml;
using Evdavik.Xml.Unserialize;
using Evdavik.Xml.Serialize;
using norlebex.GFAnalyse.definition;
using norlebex.GFAnalyse.Forms;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.GFAnalyse
{
  /// <summary>
  /// Branchenattraktivität
  /// </summary>
  [NodeAttribute("BranchenAttr", "Branchenattraktivität")]
  public class Branchenattraktivitaetnode : PrintableNode, IRendering
  {
    BrancheNavigator form;

    public Branchenattraktivitaetnode()
      : base() {
      // Each group in the catalogue becomes one child node, in catalogue order, so the child count
      // equals gruppen.Length.
      BranchenGruppe[] gruppen = katalog.Branchenattraktivitaet.gruppen;
      for (int i=0; i<gruppen.Length; i++)
        Nodes.Add(new BranchenNode(gruppen[i]));
    }

    public override Control control() {
      // The form is created on first request and then reused, so ToForm and FromForm act on the
      // same instance.
      return form ?? (form = new BrancheNavigator(this, 0));
    }

    public override Paragraph CreateRenderInfo(bool printing) {
      return null;
    }

    public override void FromForm() {
      base.FromForm();
      // Before the form has ever been shown there is nothing to read back, so only the base data
      // is collected.
      if (form!=null)
				form.GetData(m_document.Get<BranchenRating>(GFExtension.Branchenrating));
    }

    protected override void OnSetDocument() {
      base.OnSetDocument();
      // Every child must be a FormNode, because the foreach casts each one; each child receives
      // the same document as this node.
      foreach (FormNode sn in Nodes)
        sn.Document = m_document;
    }

    public override bool Printable(ref string comment) {
      return false;
    }

    public void SetData(Paragraph ri) {
    }

    public override void ToForm()  {
      base.ToForm();
      // Business fields are passed along with the ratings so the form can show answers per field.
      if (form != null)
				form.SetData(m_document.Get<Geschaeftsfelder>(GFExtension.SGF), m_document.Get<BranchenRating>(GFExtension.Branchenrating));
    }
  }
}
