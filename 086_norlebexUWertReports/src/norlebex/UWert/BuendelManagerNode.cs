/*
 * A form node that shows a FormBuendel grid filled with the InstrumentBuendelManager's lines for
 * the current document. The form is static, so all instances share it. The first call to control()
 * creates it with that node's NumAlternatives; later nodes reuse it unchanged. ToForm expects
 * control() to have run first, since m_form is null until then.
 */
using Evdavik;
using Evdavik.Documents;
using Evdavik.Nodes;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Aggr;

namespace norlebex.UWert {

  [NodeAttribute("UWBuendelmanager", "BuendelManager (Unternehmenswert-Kreditspiegel)")]
  public class BuendelManagerNode : FormNode {

    protected static teldarel.MJPlanung.FormBuendel m_form;
    protected readonly InstrumentBuendelManager m_bm = new InstrumentBuendelManager();

    private int m_NumAlternatives = 6;

    public BuendelManagerNode() {
    }

    [NodeSwitch("Anzahl Mixe")]
    public int NumAlternatives {
      get {
        return m_NumAlternatives;
      }
      set {
        // Clamps to 1..20: 0 becomes 1, 25 becomes 20.
        m_NumAlternatives = System.Math.Max(1, System.Math.Min(20, value));
      }
    }

    public override System.Windows.Forms.Control control() {
      if (m_form == null) {
        m_form = new teldarel.MJPlanung.FormBuendel();
        m_form.NumAlternatives = this.NumAlternatives;
        m_form.FirstAlternative = 0;
        // With more than one mix, columns 0 and 1 are disabled.
        if (this.NumAlternatives > 1) {
          m_form.DisabledColumns = new int[] { 0, 1 };
        }
      }
      return m_form;
    }

    public override void ToForm() {
      base.ToForm();
      m_form.SetData(((BuendelManager)m_bm).Lines(m_document));
    }
  }
}
