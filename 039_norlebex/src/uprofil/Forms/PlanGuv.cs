//using teldarel.Controls;
//using teldarel.Planung;
using Evdavik.Aggr;
using Evdavik.Controls;
using Evdavik.Fluctuation;
using Evdavik.Properties;
//using Evdavik.Summary;

namespace norlebex.uprofil.Forms
{
    public class PlanGuv:PlanInput
    {
        /// <summary>
        /// Set in the constructor from the template's writeable flag.
        /// </summary>
        protected bool zinswritable;
        public PlanGuv(PropertyTemplate jt):base(jt,new[] { "GuV" })
        {
            zinswritable = jt.GetTemplate("zinsaufwendungen").Writeable;
        }

        public void UpdateZins()
        {
            // This does nothing unless the field is writable. A missing control is skipped through
            // ?., but a control of another type makes the cast throw.
            if(zinswritable) ((PlanZinsControl)box.FindControl("zinsaufwendungen"))?.ComputeZinssatz(Jahr);
        }
    }
}
