/*
 * Shared base for aggregating simulation frames; it checks a document's periods and notifies the
 * user when their order or distance is off.
 */
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Services;
using JAManager = teldarel.uprofil.data.JAManager;

namespace norlebex.Risiken
{
    public abstract class AggregationFrame : SimulationFrame
    {
        protected void CheckPeriods(IDocument doc)
        {
            JAManager jaman = doc.JAManager() as JAManager;
            // A document without this period manager counts as passing, so no message appears.
            var status = jaman?.CheckOrderAndDistance() ?? true;
            if (!status)
            {
                Central.Instance.LocaleConsole().Prompt("MsgBox.PeriodOrder", ConsoleCategory.Notification);
            }
        }
    }
} //end namespace
