/*
 * Turns the base average debt rate into a rate that allows for default, weighted by the
 * conditional default probability and a recovery rate per year and alternative. The result is
 * floored at the value passed as rlz.
 */
using System;
using Evdavik.BaseData;
using Evdavik.Documents;
using norlebex.UWert;

namespace norlebex.Sanierung.Kredite
{
    public class MittlereFremdkapitalkosten : MittlereFremdkapitalzinsen
    {
        protected readonly double[,] m_recoveryrate;
        protected readonly double m_rlz;

        public MittlereFremdkapitalkosten(double[,] recoveryrate, double rlz,FKKostenData fk)
            : base(fk)
        {
            m_recoveryrate = recoveryrate;
            m_rlz = rlz;
        }

        public override double Fremdkapitalkosten(IFKKParameter w)
        {
            // The cast throws unless the caller passes a UWSaniParameter; year and alternative
            // must lie within the bounds of the recovery table.
            UWSaniParameter parameter = (UWSaniParameter)w;
            // Example: base 0.05, default 0.1, recovery 0.4 gives 1.05·0.9 + 0.1·0.4 − 1 = −0.015,
            // so with a floor of 0.02 the method returns 0.02.
            return Math.Max(m_rlz, (1 + base.Fremdkapitalkosten(w)) * (1 - parameter.BedingterAusfall) + parameter.BedingterAusfall * m_recoveryrate[parameter.year, parameter.alternative] - 1);
        }
    }
}
