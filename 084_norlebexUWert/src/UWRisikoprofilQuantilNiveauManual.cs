/*
 * UWGrundwert here throws InvalidOperationException on every call, without reading the Result it
 * is given.
 */
using Evdavik.Sim;
using System;

namespace norlebex.UWert
{
    public class UWRisikoprofilQuantilNiveauManual : UWRisikoprofil_
    {
        #region Constructors
        public UWRisikoprofilQuantilNiveauManual(UWDocument doc, int mix) : base (doc, mix)
        {
        }
        #endregion
        #region public methods
        public override double UWGrundwert (Result zahlung) 
        { 
            int	j = 0;

            throw new System.InvalidOperationException();
        }
        #endregion
    }
}
