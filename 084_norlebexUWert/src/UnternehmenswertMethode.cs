/*
 * Abstract base for company valuation methods that run as named mills, each giving a value, a
 * label and detail lines; the mill name defaults to the full runtime type name, and GetWorkflow
 * adds nothing unless overridden.
 */
using Evdavik.Aggr;
using Evdavik.Sim;
using Investigator;

namespace norlebex.UWert
{
   public abstract class UnternehmenswertMethode : IMill
   {
      protected string m_millname;

      public virtual void GetWorkflow( Workflow w, Supplys supply )
      {
      }

      string IMill.Name
      {
         get { return m_millname; }
         set { m_millname = value; }
      }

      public abstract string Label();

      protected UnternehmenswertMethode()
      {
         m_millname = GetType().ToString();
      }

      public abstract double Unternehmenswert();

      public abstract System.Collections.Generic.IEnumerable<UWLine> DetailLines();
   }
}
