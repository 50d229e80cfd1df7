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
// (namespace declared nowhere) using norlebex.uprofil.data;
using System.Windows.Forms;
// (declared nowhere, unused) using ElementsChart = Elements.Chart;
// (namespace declared nowhere) using norlebex.Risikofaktoren;
using norlebex.KreditSpiegel;
using norlebex.Risikofaktor;
// (namespace declared nowhere) using Htmlizer;
// (namespace declared nowhere) using norlebex.RatingBase;

namespace norlebex.FinanzNav
{
    [Node("SoftRatingNavigator", "Soft-Rating-Root")]
    public class SoftRatingNavigator : PrintableNavigatorNode
    {
        public SoftRatingNavigator()
        {
          // The soft-rating section is hidden when the current rating weights disable it.
          if ( teldarel.data.GewichteFinanzrating.CurrentInstance.DisableRatingSection )
            SetAttribute("Hidden", true);
        }
    }
}
