/*
 * Bindable list types for cost definitions and building cost definitions.
 */
using System.ComponentModel;
using System.Xml.Serialization;

namespace norlebex.Immo
{
  public class CostDefList : BindingList<CostDef>
  {
  }


  public class BuildingCostDefList : BindingList<BuildingCostDef>
  {
  }
}
