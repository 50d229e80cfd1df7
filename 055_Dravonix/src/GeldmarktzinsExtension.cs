/*
 * Registers the Geldmarktzins extension. The constructor declares the auto-created NORLEBEX.GMZ
 * document member. It then installs a Plan template override whose Geldmarktzins property
 * OnPlanGeldmarktzins computes from that member plus the EUR12M risk factor's expectation.
 */
using Dravonix;
using Evdavik;
using System;
using System.Windows.Forms;

using Evdavik.Properties;
using teldarel.data;
using Evdavik.BaseData;
using norlebex.Risikofaktor;
using Evdavik.Infrastructure.Attributes;

namespace Dravonix
{
    [Extension(id: "Geldmarktzins", context: "Geldmarktzins")]
    public class GeldmarktzinsExtension : Extension
  {
    public GeldmarktzinsExtension()  : base()
    { 
      m_DisplayName = "Geldmarktzins";
      // AutoCreate makes NORLEBEX.GMZ exist in every document, which the page and the simulation
      // component cast without checks.
      AddSpecification(new MemberSpecification("NORLEBEX.GMZ", typeof(GeldmarktzinsData), "Geldmarktzins") { AutoCreate = true });

      // The override is added to the set fetched from Central each time this extension is
      // constructed.
      OnTemplateInitialize(Central.Instance.Get(TemplateModifierSet.DefaultInstance));
    }
    
    protected void OnTemplateInitialize(ITemplateModifierSet tms)
    {
      tms.Add("Plan",
      new TemplateOverwrite(                          //Externe Funktion
         () => { return new PropertyDelegateTemplate("Geldmarktzins", OnPlanGeldmarktzins); } 
      ));
    }

    protected static double OnPlanGeldmarktzins(PropertyProvider j)
    {
      // j must be a Jahresabschluss whose JAManager.custom is the IDocument; otherwise the
      // as-casts yield null and the next line throws.
      var plan = (j as Jahresabschluss).JAManager.custom as IDocument;
      var Geldmarktzins = (GeldmarktzinsData)plan["NORLEBEX.GMZ"];
      var RFI = plan.Get<Faktoreninventar>(RF.RFI);                    // Faktoren Inventar
      var PJAS = plan.Get<Jahresabschluesse>(JA.PLANJAHRESABSCHLUESSE);// Plan-Jahresabschlüsse

      // Example: Min 1, Mod 2, Max 6 give EW 3; with an EUR12M expectation of 0.5 at this plan
      // year's index the property returns 3.5.
      double zinswert =   
        RFI.CurrentSzenario["EUR12M"]
                           .Erwartungswert(PJAS.IndexByDate(j));
      return Geldmarktzins.EW + zinswert;  
    }
  }
}
