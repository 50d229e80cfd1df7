/*
 * Node for editing and printing a plan-year income statement in a PlanGuv form. Setting
 * Jahresabschluss wraps the year in a new PlanData, and Planung reads the same year as a Planjahr.
 * control builds the form on its first call and binds one Transferer to the plan year and another
 * to the reference-year presets. ToForm pushes the data and reference settings into the form, and
 * FromForm reads the settings back into Planung. Activate and Deactivate switch the transfer on
 * and off and attach and detach the ForceDataToForm handler. OnSetDocument must run before ToForm
 * and SetData, which use doc and allg.
 */
using System.Windows.Forms;
using System.Linq;

using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Documents;
using Evdavik.Elements.Table;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Tools;
using static Evdavik.Transferer;
//using Evdavik.Plausibility;
using Evdavik.Nodes;
using Evdavik.Render;
using Evdavik.Services;
using Evdavik.Aggr;
using Evdavik.Properties;

using teldarel.data;
using teldarel.uprofil.data;
using teldarel;
using static norlebex.uprofil.Forms.PlanInput;
using norlebex.uprofil.Forms;

using Evdavik.Formatting;
using teldarel.common;

namespace norlebex.uprofil
{
  [HelpAttribute ("U9.html")]
  [NodeAttribute ("PlanGuv", "Plan-GuV")]
  public class PlanGuvNode : PrintableNode, IRendering, IJahresabschlussChild
  {
    protected PlanGuv form;
    /// <summary>
    /// Static, so every PlanGuvNode gets the same form object, created from the template of the
    /// first node that builds it.
    /// </summary>
    protected static PlanGuv m_form;

    protected RDoc doc;

    protected PlanData m_data;
    protected SafeWrap<Allgemeines> allg;

    public override string FullName
    {
      get
      {
        return base.FullName + " " + Jahresabschluss.jahrgang;
      }
    }

    public Jahresabschluss Jahresabschluss
    {
      get
      {
        return m_data == null ? null : m_data.j as Jahresabschluss;
      }

      set
      {
        // The setter always builds a fresh PlanData with a null second argument.
        m_data = new PlanData (value, null);
      }
    }

    public string JAID
    {
      get;
      set;
    }

    public override NodeID NodeUniqueID
    {
      get
      {
        return new NodeID ("#JA#\\\\" + JAID + "\\\\" + NodeName);
      }
    }

    public Planjahr Planung
    {
      // FromForm and ToForm dereference this, so they need the year to be a Planjahr.
      get { return m_data == null ? null : m_data.j as Planjahr; }
    }

    public override void Activate ()
    {
      base.Activate ();

      // Needs control to have run first, because m_transfer is created there.
      m_transfer.Disabled = false;
      // Removing the handler before adding it keeps repeated activations from registering it
      // twice.
      form.ForceDataToForm -= new ForceDataToFormEventHandler (OnForceUpdate);
      form.ForceDataToForm += new ForceDataToFormEventHandler (OnForceUpdate);
    }

    private void ApplySteuersatz_Click ()
    {
      // Acts only while this node is the selected tree node.
      if (m_transfer != null && TreeView != null && TreeView.SelectedNode == this)
      {
        double gewinn, steuersatz;

        var item2 = (PlanSteuerControl)form.m_boxes[0].FindControl ("EuESteuern");
        // If either number fails to parse or the tax control is missing, nothing changes.
        if (item2 != null && double.TryParse (((PlanSummeControl)form.m_boxes[0].FindControl ("ErgebnisVorSteuer")).Summe.Text, System.Globalization.NumberStyles.Any, null, out gewinn) && double.TryParse (item2.ExtraControl.Text, System.Globalization.NumberStyles.Any, null, out steuersatz))
        {
          if (gewinn < 0)
            gewinn = 0;

          // Tax is the pre-tax result times the rate in percent; for example, 200000 at 30 gives
          // 60000, and a loss counts as 0.
          item2.InputControl.Text = doc.currency.Format (gewinn * steuersatz / 100, false);

          if (m_transfer != null && m_transfer.Status == transferstatus.ok)
          {
            m_transfer.FormToData ();
            foreach (var t in m_transfer.TransferItems)
            {
              // The rate field is skipped so that the typed rate is not overwritten from the data.
              if (t.formitem != item2.ExtraControl)
                t.DataToForm ();
            }
          }
        }
      }
    }

    public override Control control ()
    {
      if (form == null)
      {
        CreateForm ();
        m_transfer = new Evdavik.Transferer ((Control)form);
        m_transfer.AutoUpdate = true;

        form.CreateTransferers (m_transfer, m_data.j);

        m_data.VorgabeTransfer = new Evdavik.Transferer ((Control)form);
        // The second Transferer fills the preset fields from Vorjahr, separately from the plan
        // year's own fields.
        form.CreateTransferersVorgaben (m_data.VorgabeTransfer, m_data.Vorjahr);
        form.ForceDataToForm += new ForceDataToFormEventHandler (OnForceUpdate);
      }

      return form;
    }
    
    public virtual void CreateForm ()
    {
      // Creates the shared form only when none exists yet.
      form = m_form ?? (m_form = new PlanGuv ((PropertyTemplate)m_data.j.Template));
    }

    public override Paragraph CreateRenderInfo (bool printing)
    {
      return new Paragraph (new RenderInfo[] 
				{            
          new RenderIstJahresabschluss(true, false) 
					{
            // The paragraph has a single statement, which SetData reads as ri[0].
            title = Central.Instance.Translator()["JA.Plan.GuV.Report"] 
          }
        }, this);
    }

    public override void Deactivate ()
    {
      base.Deactivate ();

      m_transfer.Disabled = true;
      form.ForceDataToForm -= new ForceDataToFormEventHandler (OnForceUpdate);
    }

    public override void FromForm ()
    {
      base.FromForm ();

      // The GetDoubleValue calls write straight into Planung's fields through out parameters.
      Planung.refjahr = form.reference.ListeJahresabschluesse.Text;
      form.reference.VorgabeProzente.GetDoubleValue (out Planung.VorgabePercent);
      form.reference.NeuerUmsatz.GetDoubleValue (out Planung.VorgabeUmsatz);
      form.reference.Umsatzerhoehung.GetDoubleValue (out Planung.VorgabeUmsatzaenderung);
    }

    public override string heading ()
    {
      return Central.Instance.Translator() ["JA.Plan.Guv.Heading"];
    }

    private void OnForceUpdate ()
    {
      if (m_transfer != null && TreeView != null && TreeView.SelectedNode == this)
        m_transfer.DataToForm ();
    }

    protected override void OnSetDocument ()
    {
      base.OnSetDocument ();

      doc = new RDoc (m_document);

      allg = new SafeWrap<Allgemeines> (m_document, UP.Allgemeines);
    }

    /// <summary>
    /// Size and branch index come from the document's Allgemeines wrapper set up in OnSetDocument.
    /// </summary>
    public void SetData (Paragraph ri)
    {
      ((RenderIstJahresabschluss)ri[0]).SetData (new JJdoc (doc.currency, m_data.j, allg.Content.groesse, allg.Content.branchenindex));
    }

    public override void ToForm ()
    {
      form.Data = m_data;
      form.SetCurrency (doc.currency);
      base.ToForm ();

      // SetReference gets all years from the JAManager, may update refjahr by reference and
      // returns the reference year.
      var vorjahr = form.reference.SetReference (((JAManager)doc.doc["TELDAREL.JAManager"]).ItemArray (), ref Planung.refjahr, Planung);
      form.reference.VorgabeProzente.SetDoubleValue (Planung.VorgabePercent);
      form.reference.NeuerUmsatz.NumberFormat = doc.currency;
      form.reference.NeuerUmsatz.SetDoubleValue (Planung.VorgabeUmsatz);
      form.reference.Umsatzerhoehung.SetDoubleValue (Planung.VorgabeUmsatzaenderung);

      // The preset Transferer is pointed at the current reference year on every ToForm, then
      // filled from it.
      m_data.VorgabeTransfer.SetContainer (new Forms.Input.PropertyTransfer (vorjahr));
      m_data.VorgabeTransfer.DataToForm ();

      form.UpdateZins ();
      form.UpdatePercent ();
    }
  }
}
