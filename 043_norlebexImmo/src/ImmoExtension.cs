/*
 * Registers the real-estate extension's document members on construction: auto-created ImmoDoc and
 * AssetSales members, a cached computed member for alternative labels, and two plain members
 * holding UWert calculation values. It also adds an application-scope cash setting with default
 * 1.0. After a document loads, the ImmoDoc graph layers are rebuilt. Config reads the ImmoConfig
 * from the shared catalog. AlternativeNamingImmo supplies the fixed labels for alternative
 * numbers.
 */
using norlebex.Distribution;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.BaseData;
using Evdavik.GlobalRes;
using Evdavik.Graph;
using Evdavik.Infrastructure.Attributes;
using System.Xml.Serialization;
using norlebex.UWert;

namespace norlebex.Immo
{
  [Extension("Immo", "Immobilien")]
  [ConfigFile("VC.Immo", "ImmoConfig", typeof(ImmoConfig))]
  public class ImmoExtension : Extension
  {
    /// <summary>
    /// Catalog key under which Config looks up the ImmoConfig loaded from the registered config
    /// file.
    /// </summary>
    private static readonly Key<Cat, ImmoConfig> mykatalog = new Key<Cat, ImmoConfig>("VC.IMMO");
    public ImmoExtension()
    {
      m_DisplayName = "Immobilien";

      this.AddSpecification(new MemberSpecification("NORLEBEX.IMMO", typeof(ImmoDoc), nameof(ImmoDoc))
      { AutoCreate = true });

      this.AddSpecification(new MemberSpecification("NORLEBEX.AssetSales", typeof(AssetSales), nameof(AssetSales))
      { AutoCreate = true });


      AddSpecification(new CachedComputedMemberSpecification<IAlternativeLabel, AlternativeNamingImmo>(AlternativeNamingDefault.AlternativeNamingMember));

      // Werte für die UWert-Berechnung
      this.AddSpecification(new MemberSpecification(VC.UWPARAMETER, "UWParameter"));
      this.AddSpecification(new MemberSpecification(VC.WACHSTUM, "Wachstum"));


      // The default definition is added only when the settings hold no value under the cash name
      // yet.
      if (!Central.Instance.Get<ISettings>(Sole.Settings)
        .HasValue(VC.cash.Name))
        My.AddDefinition(new UserSettingsDefinition<double>(VC.cash.Name,
          SettingsScope.Application, 1.0));
    }

    
    public override void AfterLoadObject(IDocumentMember dm)
    {
      base.AfterLoadObject(dm);

      // Only the ImmoDoc member needs post-load work: its layers must be restored against the
      // shape template species after deserialization.
      if (dm.Name == "NORLEBEX.IMMO")
      {
        var doc = (ImmoDoc)dm.DataObject;
        foreach (GraphLayer gl in doc.Layers)
          gl.RestoreAfterDeserialization(ShapeTemplate.OnlyInstance.species);
      }
    }

    /// <summary>
    /// Konfiguration der Immobilien-Komponent(VC.IMMO)
    /// </summary>
    public static ImmoConfig Config
    {
      get
      {
        return Central.Instance.Get<IReadOnlyCatalog>(Sole.Catalog).Get(mykatalog);
      }
    }

  }



  /// <summary>
  /// Stellt die Namensauflösung für die Nummern der Alternativenfelder von Immo bereit
  /// </summary>
  public class AlternativeNamingImmo : IAlternativeLabel, IComputedMember<IAlternativeLabel>
  {
    /// <summary>
    /// Example: 1 yields "Betrieb", and 5 yields "Unbekannt 5"; the format argument does not change
    /// the result.
    /// </summary>
    public string NumberToName(int number, ResultNameFormat format = ResultNameFormat.Label)
    {
      switch (number)
      {
        case 0: return "Gesamt";
        case 1: return "Betrieb";
        case 2: return "Insolvenz";
        default: return "Unbekannt " + number;
      }
    }


    /// <summary>
    /// Default for creating
    /// </summary>
    public int DefaultCount => 3;

    /// <summary>
    /// Returns itself because the labels are fixed and need no document, which is also why
    /// SetDocument does nothing.
    /// </summary>
    IAlternativeLabel IComputedMember<IAlternativeLabel>.Compute()
    {
      return this;
    }
    void IComputedMember<IAlternativeLabel>.SetDocument(IDocument doc) { }
  }


  [XmlRoot()]
  public class ImmoConfig
  {
    public KindOfUse[] KindOfUse;
  }
}
