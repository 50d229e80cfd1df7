using System.Windows.Forms;
using Evdavik.Properties;
using Evdavik.Formatting;
//using Evdavik.Formatting.Definitions;
using Evdavik.TransferItems;

namespace norlebex.uprofil
{
    public partial class PlanInputControl
    {
    }
}
