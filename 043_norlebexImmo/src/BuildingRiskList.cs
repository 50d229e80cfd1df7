/*
 * Gives building risks a bindable list type with no added behaviour.
 */
using System.ComponentModel;

namespace norlebex.Immo
{
    public class BuildingRiskList : BindingList<BuildingRisk> { }
  
}
