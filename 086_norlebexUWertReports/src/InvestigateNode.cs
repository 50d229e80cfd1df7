/*
 * A form node showing an InvestigateControl, with a child node for all valuation variants. When a
 * document is set, it clears the graph viewer, supplies the UW parameters and adds one root built
 * from the simulation of alternative 0.
 */
using Investigator;
using Microsoft.Msagl.Drawing;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Services;

namespace norlebex.UWert.Reports {

  [NodeAttribute("Investigate", "Investigate")]
  public class InvestigateNode : FormNode {
    InvestigateControl m_form;

    public InvestigateNode() {
      m_form = new InvestigateControl();
      Nodes.Add(new UWAllResultsNode { Text = Central.Instance.Translator()["VC.Bewertungsvarianten"] });
    }

    public override System.Windows.Forms.Control control() {
      return m_form;
    }


    protected override void OnSetDocument() {
      base.OnSetDocument();
      m_form.gViewer.Graph = new Graph();
      UWDocument uw = new UWDocument(m_document);
      m_form.di.supplies = new ExternalSupply(uw.UWParameter);
      // Only alternative 0 is investigated, whatever mix is selected elsewhere.
      m_form.di.AddRoot(UWRisikozuschlag.Create(uw, MassnahmeSimulation.Create(uw, 0)));

    }
  }

}
