/*
 * Defines building cost types and keeps a static, case-insensitive registry of them. The static
 * constructor fills the registry with seven built-in definitions, each with a 19% VAT rate.
 * Register adds more, and Definitions reads them back. BuildingCostList.Validate takes a separate
 * definition list and removes every cost whose cid has no match in it.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;
using System.Linq;
using System.Xml.Serialization;

namespace norlebex.Immo
{
  [DebuggerDisplay("BuildingCostDef : {cid}, {scale}, {recurrence}")]
  public class BuildingCostDef
  {

    #region Attributes
    private string m_cid;
    #endregion
    #region Properties
    [DisplayName("Kennung")] public string cid 
    { 
      get
      {
        // The first read of an unset cid stores a new GUID string, so later reads return that same
        // value and never null.
        if (m_cid == null)
          m_cid = Guid.NewGuid().ToString();
        return m_cid;
      }
      set
      {
        m_cid = value;
      }
    }
    [DisplayName("Bezeichnung")] public string label { get; set; }
    [DisplayName("USt-Satz")] public double UStSatz { get; set; }
    public string Inflation { get; set; }
    [DisplayName("Bezug")] public BuildingReferenceScale scale { get; set; }
    [DisplayName("Turnus")] public BuildingRecurrence recurrence { get; set; }
    #endregion

    #region Static Part
    private static Dictionary<string, BuildingCostDef> m_list;

    /// <summary>
    /// Each built-in definition sets its cid before Register runs, so the fixed names become the
    /// keys instead of generated GUIDs.
    /// </summary>
    static BuildingCostDef(){ 
      m_list = new Dictionary<string, BuildingCostDef>(StringComparer.InvariantCultureIgnoreCase);
      
      Register(new BuildingCostDef() { cid = "Marketing", label = "Marketing", UStSatz = 0.19 });
      Register(new BuildingCostDef() { cid = "Verwaltung", label = "Verwaltung", UStSatz = 0.19 }); 
      Register(new BuildingCostDef() { cid = "Betreiber", label = "Betreiber", UStSatz = 0.19 }); 
      Register(new BuildingCostDef() { cid = "Sonst", label = "Sonstige Kosten", UStSatz = 0.19 }); 
      Register(new BuildingCostDef() { cid = "Inst", label = "Instandhaltung", UStSatz = 0.19 }); 
      Register(new BuildingCostDef() { cid = "Makler", label = "Maklerprovision", UStSatz = 0.19 });
      Register(new BuildingCostDef() { cid = "Ausbau", label = "Mieterausbau", UStSatz = 0.19 }); 
    }

    /// <summary>
    /// Dictionary.Add throws ArgumentException on a duplicate key, and the comparer ignores case,
    /// so registering "marketing" fails once "Marketing" exists.
    /// </summary>
    public static void Register(BuildingCostDef def)
    {
      m_list.Add(def.cid, def);
    }
    /// <summary>
    /// Returns the dictionary's live value collection, so later Register calls also show up in it.
    /// </summary>
    public static IEnumerable<BuildingCostDef> Definitions { get { return m_list.Values; } }

    #endregion
  }

  public class BuildingCostList : BindingList<BuildingCost>
  {
    public void Validate(BuildingCostDefList def)
    {
      // The Except comparison is case-sensitive, unlike the registry. ToArray takes a snapshot
      // first because removing items while enumerating the list would throw.
      foreach (var x in this.Where(y => (from z in this select z.cid).Except(from w in def select w.cid).Contains(y.cid)).ToArray())
        Remove(x);
    }
  }

}
