using Evdavik.Infrastructure.Attributes;
using System.Windows.Forms;
using Evdavik.Render;
using Evdavik.Nodes;

namespace norlebex.Risiken
{
  [Node("RatingImpact", "RatingImpact")]
  public class RatingImpactNode : PrintableNode,IRendering
  {
    /// <summary>
    /// Das Formular, welches die Eingaben im Dokument-Abschnitt darstellt
    /// </summary>
    protected FormRatingImpact m_form;
    /// <summary>
    /// Steuerelement, das in der GUI-Oberfläche dargestellt wird
    /// </summary>
    public override Control control() => form;

    public override bool Copyable() => true;

    /// <summary>
    /// Erzeugt Ausgabe-Element
    /// </summary>
    public override Paragraph CreateRenderInfo(bool printing)
    {
      return new Paragraph(form.CreateRI(), this);
    }
    public override object GetSelectedTable()
    {
      // Only the first selected element is used, and it is assumed to be a TableRenderInfo; any
      // other selection throws here.
      return ((TableRenderInfo)form.Selection[0]).GetTable();
    }
    public virtual bool HtmlCopyableSelected()
    {
      return IsTableSelected();
    }
    public override bool IsTableSelected()
    {
      var tablesonly = true;
      var Selection = form.Selection;
      for (int i = 0; i < Selection.Length; i++)
        tablesonly &= Selection[i].GetType().IsSubclassOf(typeof(TableRenderInfo));
      // With an empty selection the loop leaves the flag true, so the length check is what makes
      // "nothing selected" answer false.
      return tablesonly && Selection.Length > 0;
    }
    public void SetData(Paragraph ri)
    {
      form.SetDataRI(ri, m_document);
    }
    /// <summary>
    /// Überschreibt die Read-Methode des IOForms
    /// </summary>
    public override void ToForm()
    {
      // Results are set before Render so that the form draws from the current document.
      form.SetResults(m_document);
      form.Render();
      base.ToForm();
    }

    /// <summary>
    /// Das Formular wird beim ersten Mal erzeugt
    /// </summary>
    public virtual FormRatingImpact form
    {
      // The form is created on first access with the document current at that moment, and that one
      // instance is kept for the node's lifetime.
      get { return m_form ?? (m_form = new FormRatingImpact(m_document)); }
    }
  }
}
