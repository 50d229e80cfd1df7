namespace SYLETEC.forms;

using System.Windows.Forms;
using Evdavik.Aggr;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;

/// <summary>Tree node (type name "VC.Node") editing the document's value chain in WKette1, with staff and costs per activity.</summary>
[Node("VC.Node", "Wertschöpfungskette (Mitarbeiter, Kosten)")]
public class WKette1Node : FormNode
{
    WKette1 form;

    public override Control control() => form ??= new WKette1();

    public override void ToForm()
    {
        base.ToForm();
        ((WKette1)control()).SetData(m_document.Get(UP.Wertschoepfungskette), m_document.Get(Allg.CURRENCYChangable));
    }

    public override void FromForm()
    {
        var data = m_document.Get(UP.Wertschoepfungskette);
        form?.GetData(ref data);
        base.FromForm();
    }
}
