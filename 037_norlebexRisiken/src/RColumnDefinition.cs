/*
 * Column definition for risk tables, tying generic column handling to RisikoCellArg and
 * RisikoLegende, plus an IsMassnahme flag.
 */
using teldarel.uprofil.data;

namespace norlebex.Risiken
{
  public class RColumnDefinition : GenericColumnDefinition<RisikoCellArg, teldarel.data.RisikoLegende>
  {
    public RColumnDefinition(string name, object label, bool cangroup) : base(name, label, cangroup)
    {
    }

    public bool IsMassnahme { get; set; }
  }
}
