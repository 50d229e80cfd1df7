/*
 * UWGrundwert builds an equity discount from EKK(), m_sra and rlz, steps it to period one (j+1
 * with j = 0), then throws InvalidOperationException on every call.
 */
using Evdavik.Sim;
using norlebex.gesamtrating;
using System;

namespace norlebex.UWert
{
    public class UWRisikoprofilDiskontEigenkapital : UWRisikoprofil_
    {
        #region Constructors
        public UWRisikoprofilDiskontEigenkapital(UWDocument doc, int mix) : base (doc, mix)
        {
        }
        #endregion

        #region public methods
        public override double UWGrundwert (Result zahlung) 
        { 
            int	j = 0;

            IDiskont p = DiskontEKK.CreateDiskont(u.EKK(), m_sra, u.rlz);
            p.StepTo(j+1);

            throw new System.InvalidOperationException();
        }
        #endregion
    }
}
