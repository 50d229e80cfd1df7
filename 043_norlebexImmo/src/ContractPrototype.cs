/*
 * Describes a contract template: vacancy periods, VAT handling, kind of use, default probability,
 * durations held as Cabinet values, rent rolls and costs. The constructors create every Cabinet
 * property, and Rent, Rent2 and Costs are created on first read, so a fresh prototype exposes none
 * of these as null. Two underscore-prefixed properties handle XML: one stores the kind of use as
 * its kind string, the other turns a single vacancy element into a list entry.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;
using Evdavik.Distribution;

namespace norlebex.Immo
{
  public class Leerstand
  {
    public int frommonth { get; set; }
    public Cabinet LeerstandsDauer { get; set; }

    /// <summary>
    /// Creates LeerstandsDauer up front so a vacancy entry never holds a null duration.
    /// </summary>
    public Leerstand()
    {
      LeerstandsDauer = new Cabinet();
    }
  }

  [DebuggerDisplay("ContractPrototype {typename}")]
  public class ContractPrototype
  {
    public string typename { get; set; }
    public readonly BindingList<Leerstand> leerstand = new BindingList<Leerstand>();

    [XmlElement("LeerstandsDauer")]
    public Cabinet __LeerstandsDauer
    {
      get
      {
        // Always returns null, so reading gives nothing back. Vacancy data is held in the
        // leerstand list instead.
        return null;
      }
      set
      {
        // Every assignment appends a new entry starting at month 0 rather than replacing one, so
        // two assignments leave two entries.
        leerstand.Add(new Leerstand { frommonth = 0, LeerstandsDauer = value });
      }
    }
    public bool NondeductableVAT { get; set; }
    [XmlIgnore]
    public KindOfUse Nutzungsart { get; set; }
    [XmlElement("Nutzungsart")]
    public string __Nutzungsart
    {
      get
      {
        if (Nutzungsart == null)
          return null;
        return Nutzungsart.kind;
      }
      set
      {
        // Takes the first kind in KindOfUse.AllKinds whose kind matches exactly. An unknown string
        // gives null, the same result as passing null.
        if (value == null) Nutzungsart = null; else
          Nutzungsart = KindOfUse.AllKinds.Where(x => x.kind == value).FirstOrDefault();
      }
    }
    public double PoD { get; set; }
    public Cabinet Ausfalldauer { get; set; }
    public double Inkassoerfolg { get; set; }
    public Cabinet Vertragslaufzeit { get; set; }
    public Cabinet Optionslaufzeit { get; set; }
    public Cabinet Optionsanzahl { get; set; }
    public double OptionsWahrscheinlichkeit { get; set; }
    public double VerlängerungsWahrscheinlichkeit { get; set; }
    public Cabinet VerlängerungsDauer { get; set; }

    private RentalRoll m_Rent;
    private RentalRoll m_Rent2;

    /// <summary>
    /// Assigning null does not stick: the next read creates a fresh empty RentalRoll.
    /// </summary>
    public RentalRoll Rent { get { if (m_Rent == null) m_Rent = new RentalRoll(); return m_Rent; } set { m_Rent = value; } }
    public RentalRoll Rent2 { get { if (m_Rent2 == null) m_Rent2 = new RentalRoll(); return m_Rent2; } set { m_Rent2 = value; } }

    private CostList m_Costs;
    public CostList Costs { get { if (m_Costs == null) m_Costs = new CostList(); return m_Costs; } set { m_Costs = value; } }

    /// <summary>
    /// Every Cabinet-typed property except the vacancy duration is created here.
    /// </summary>
    public ContractPrototype()
    {
      Ausfalldauer = new Cabinet();
      Vertragslaufzeit = new Cabinet();
      Optionslaufzeit = new Cabinet();
      Optionsanzahl = new Cabinet();
      VerlängerungsDauer = new Cabinet();
    }
  }

  public class PrototypeList : List<ContractPrototype>
  {
    public PrototypeList() : base()
    { }
  }

}
