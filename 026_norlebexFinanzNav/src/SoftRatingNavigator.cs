/*
 * A navigator root node for the soft-rating section; the constructor marks it hidden when the
 * current financial-rating weights disable the rating section.
 */
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Nodes;
using Evdavik.Infrastructure.Attributes;

using Evdavik.Nodes;
using Evdavik.Infrastructure.Attributes;
using teldarel.data;
using Evdavik.Basics;
using Evdavik.Documents;
using Evdavik.Properties;
// using norlebex.uprofil.data;
using System.Windows.Forms;
// (unused) using ElementsChart = Elements.Chart;
// using norlebex.Risikofaktoren;
using norlebex.KreditSpiegel;
using norlebex.Risikofaktor;
// using Htmlizer;
// using norlebex.RatingBase;

namespace norlebex.FinanzNav
{
    [Node("SoftRatingNavigator", "Soft-Rating-Root")]
    public class SoftRatingNavigator : PrintableNavigatorNode
    {
        public SoftRatingNavigator()
        {
          if ( teldarel.data.GewichteFinanzrating.CurrentInstance.DisableRatingSection )
            SetAttribute("Hidden", true);
        }
    }
}
