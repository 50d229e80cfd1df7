// The part's own data model that the sources use: the document member "NORLEBEX.IMMO",
// rent rolls, kinds of use, sale references/prices/payments, construction shares and the first-name list of the namer.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Xml.Serialization;
using Evdavik.Graph;
using Evdavik.TimeSeries;
using norlebex.Risikofaktor;

namespace norlebex.Immo
{
  /// <summary>
  /// The property model of a document (member "NORLEBEX.IMMO"): the graph of plots, buildings, compounds and their
  /// purchase/construction/sale nodes (layer 0), the simulated years and the cost definitions and contract
  /// prototypes the nodes refer to.
  /// </summary>
  public class ImmoDoc
  {
    public GraphLayer[] Layers = { new GraphLayer() };
    public int SimulationYears = 10;
    public CostDefList costdefinitions = new CostDefList();
    public BuildingCostDefList buildingcostdefinitions = new BuildingCostDefList();
    public PrototypeList prototypes = new PrototypeList();

    /// <summary>The land-value (Bodenrichtwert) risk factors of the risk-factor configuration.</summary>
    [XmlIgnore]
    public IEnumerable<RFDef> BRWs => RFSetup.Configuration.definitions.AllSystemdefined.Where(x => x.group == RFDef.BRW);
  }

  /// <summary>Rent of a contract prototype: the rent phases, the index (inflation) and market-rent series and the indexing rule.</summary>
  public class RentalRoll
  {
    public BindingList<RentPrice> phases = new BindingList<RentPrice>();
    public BindingList<RentInflation> inflations = new BindingList<RentInflation>();
    public BindingList<RentInflation> marketprices = new BindingList<RentInflation>();
    public RentScale RentScale { get; set; }
    /// <summary>Index change (relative) below which the rent is not adapted.</summary>
    public double InflationThreshold { get; set; }
    /// <summary>Absolute index change below which the rent is not adapted.</summary>
    public double InflationAbsolute { get; set; }
    /// <summary>Month of the contract from which indexing applies.</summary>
    public int InflationStartMonth { get; set; }
  }

  /// <summary>A kind of use (office, retail, flat, parking ...) from the catalogue VC.IMMO.</summary>
  public class KindOfUse
  {
    [XmlAttribute] public string kind { get; set; }
    [XmlAttribute] public string label { get; set; }
    public static IEnumerable<KindOfUse> AllKinds => ImmoExtension.Config.KindOfUse;
    public override string ToString() => label ?? kind;
  }

  /// <summary>The four monthly payments of a unit the sale price is derived from.</summary>
  public class SalePayments
  {
    public SaleReference.SalePayment cold, charges, forwardablecosts, nonforwardablecosts;

    public static void DebugTitle(string phase, List<string> debug) => debug.Add(phase + ": Preis; kalt; Nebenkosten; umlagefähig; nicht umlagefähig");

    public void DebugPrice(string price, List<string> debug) =>
      debug.Add(string.Format("{0}; {1}; {2}; {3}; {4}", price, cold(), charges(), forwardablecosts(), nonforwardablecosts()));
  }

  /// <summary>
  /// What a sale multiplier is applied to: the cold rent, the warm rent (cold rent plus charges) or the net income
  /// (warm rent less all costs).
  /// </summary>
  public class SaleReference
  {
    public delegate double SalePayment();

    public string reference { get; }
    public string label { get; }
    private readonly Func<SalePayments, double> m_result;

    private SaleReference(string reference, string label, Func<SalePayments, double> result)
    {
      this.reference = reference;
      this.label = label;
      m_result = result;
    }

    public double Result(SalePayments p) => m_result(p);

    public static readonly SaleReference[] AllReferences =
    {
      new SaleReference("cold", "Kaltmiete", p => p.cold()),
      new SaleReference("warm", "Warmmiete", p => p.cold() + p.charges()),
      new SaleReference("net", "Reinertrag", p => p.cold() + p.charges() - p.forwardablecosts() - p.nonforwardablecosts()),
    };
  }

  /// <summary>Which rent a sale is valued with: the contract's, the market's, a fixed price or none.</summary>
  public class SalePrice
  {
    public string price { get; }
    public string label { get; }
    private SalePrice(string price, string label) { this.price = price; this.label = label; }

    public static readonly SalePrice[] AllReferences =
    {
      new SalePrice("Contract", "Vertragsmiete"), new SalePrice("Market", "Marktmiete"),
      new SalePrice("Fix", "Festpreis"), new SalePrice("Zero", "Null"),
    };
  }

  /// <summary>Share of the construction costs paid in a month counted from the construction start.</summary>
  public class ConstructionShare
  {
    [DisplayName("Monat")] public int Month { get; set; }
    [DisplayName("Anteil")] public double share { get; set; }
  }

  public class ConstructionShareList : BindingList<ConstructionShare> { }

  /// <summary>The first names the namer draws unit and tenant names from (resource vornamen_TOP500_2009).</summary>
  [XmlRoot("firstnames")]
  public class firstnames
  {
    [XmlArrayItem("name")] public string[] male;
    [XmlArrayItem("name")] public string[] female;
  }
}

namespace norlebex.Immo.Contracts
{
  /// <summary>Rent scales of parking spaces: Mittel is the rent per square metre.</summary>
  public static class Stellplatz
  {
    public static class ScaleForm
    {
      public const RentScale Mittel = RentScale.QM;
    }
  }
}
