/*
 * Defines cost types and keeps a static, case-insensitive registry of ten built-in definitions,
 * each with a 19% VAT rate. ClaimedForwardable multiplies the forwardable share by the claimable
 * share. For example, Forwardable 1 and ForwardableClaims 0.8 give 0.8. Only "UBK" starts with
 * Forwardable 1; the others keep 0 and so claim 0. CostList.Validate removes every cost whose cid
 * is missing from a given CostDefList.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Xml.Serialization;
using System.ComponentModel;

namespace norlebex.Immo
{
  [DebuggerDisplay("CostDef : {cid}, {scale}, {recurrence}")]
  public class CostDef
  {

    #region Attributes
    private string m_cid; 
    #endregion
    #region Properties
    public string cid 
    { 
      get
      {
        // The first read of an unset cid stores a new GUID string, which keeps every definition
        // keyable.
        if (m_cid == null)
          m_cid = Guid.NewGuid().ToString();
        return m_cid;
      }
      set
      {
        m_cid = value;
      }
    }
    public string label { get; set; }
    public double UStSatz { get; set; }
    public double Forwardable { get; set; }
    public double ForwardableClaims { get; set; } 
    public double ClaimedForwardable { get { return Forwardable * ForwardableClaims; } }
    public string Inflation { get; set; }
    public ReferenceScale scale { get; set; }
    public Recurrence recurrence { get; set; }
    #endregion 

    #region Constructors
    public CostDef()
    {
      // Defaults to 1, so ClaimedForwardable equals Forwardable until changed. Object initializers
      // run after this, so they can override it.
      ForwardableClaims = 1;
    } 
    #endregion

    #region Static Part
    private static Dictionary<string, CostDef> m_list;

    static CostDef(){ 
      m_list = new Dictionary<string, CostDef>(StringComparer.InvariantCultureIgnoreCase);


      Register(new CostDef() { cid = "Marketing", label = "Marketing", UStSatz = 0.19 });
      Register(new CostDef() { cid = "Verwaltung", label = "Verwaltung", UStSatz = 0.19 }); 
      Register(new CostDef() { cid = "Betreiber", label = "Betreiber", UStSatz = 0.19 }); 
      Register(new CostDef() { cid = "Sonst", label = "Sonstige Kosten", UStSatz = 0.19 }); 
      Register(new CostDef() { cid = "Inst", label = "Instandhaltung", UStSatz = 0.19 }); 
      Register(new CostDef() { cid = "Makler", label = "Maklerprovision", UStSatz = 0.19 });
      Register(new CostDef() { cid = "Ausbau", label = "Mieterausbau", UStSatz = 0.19 });
      Register(new CostDef() { cid = "UBK", label = "Umlegbare Betriebskosten", UStSatz = 0.19, Forwardable = 1 });
      Register(new CostDef() { cid = "NUBK", label = "Nicht Umlegbare Betriebskosten", UStSatz = 0.19 });
      Register(new CostDef() { cid = "Ausfall", label = "Ausfallkosten (Inkasso, Anwalt)", UStSatz = 0.19 });
    }

    /// <summary>
    /// Throws ArgumentException on a duplicate cid. Keys ignore case, so "ubk" and "UBK" collide.
    /// </summary>
    public static void Register(CostDef def)
    {
      m_list.Add(def.cid, def);
    }
    /// <summary>
    /// The live value collection, so it also shows definitions registered later.
    /// </summary>
    public static IEnumerable<CostDef> Definitions { get { return  m_list.Values; } }

    #endregion
  }

  public class CostList : BindingList<Cost>
  {
    public void Validate(CostDefList def)
    {
      // Die Kosten müssen zu einer Kostendefinition passen, ansonsten werden die Kosten entfernt. Dies
      // ist beim Umbenennen bspw. notwendig.
      foreach (var x in this.Where(y => (from z in this select z.cid).Except(from w in def select w.cid).Contains(y.cid)).ToArray())
        Remove(x);
    }
  }

}
