/*
 * Registers the crisis-question extension. It declares a document member holding an
 * Erfolgspotential for the crisis answers and attaches a merger to it. After configuration it
 * warns the user if the crisis-question catalogue failed to load.
 */
using Evdavik;
using System;
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Erfolgsfaktoren;
using Evdavik.GFFrame;
using Evdavik.Infrastructure;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Nodes;
using Evdavik.Services;
using Evdavik.Xml.Unserialize;
using norlebex.GFAnalyse.definition;

namespace norlebex.GFAnalyse
{
	[ExtensionAttribute("GFKrise", "Krisenfragen")]
  [ConfigFileAttribute("NORLEBEX.Krise", "Krisenfragen-Definition", typeof(Krisenfragen))]
  public class GFKrise : Extension
  {
    public static DocMbr<Erfolgspotential> Krise;

    static GFKrise()
    {
      // The name string is turned into a typed member key through DocMbr's explicit conversion;
      // ReportKrise reads the document member through this key.
      Krise=(DocMbr<Erfolgspotential>)"NORLEBEX.Krise";
    }

    public GFKrise()
    : base()
    {
      MemberSpecification ms;

      ms = new MemberSpecification(Krise.Name, typeof(Erfolgspotential), "fvgkrise");
      ms.Version="2";
      // Merging is keyed on the business-field member name, so crisis answers are combined per
      // business field.
      ms.Merger=new DefaultOverwriteMerger(Krise, "Krisenfragen", GFExtension.SGF.Name);
      AddSpecification(ms);
    }

    public override void CheckFinalConfig()
    {
      base.CheckFinalConfig();
      if (katalog.Krisenfragen == null)
        MessageBox.Show(Evdavik.Central.Instance.Translator()["VC.GFAnalyseKrieseFehlt"]);
    }
  }
}
