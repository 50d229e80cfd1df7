/*
 * Narrows the DCF formulas to a UWRisikozuschlag model and replaces the base discount rate with
 * one derived from that model.
 */
using norlebex.UWert;
using System.Windows.Forms;
// using norlebex.UWert.Werkzeuge;
// using norlebex.UWert.Presentation.Werkzeuge;
using Evdavik.Basics;
namespace norlebex.UWert.Reports
{
    public abstract class FormulasRisikozuschlag : FormulasDCF
    {
        public UWRisikozuschlag ur => (UWRisikozuschlag)Modell;
        public FormulasRisikozuschlag(UWDocument doc, int mix) : base(doc, mix)
        {
        }
        #region überschrieben
        public override double Diskontierungssatz()
        {
            // Fetches the payment for period TVPeriod first and hands it to DiskontsatzTV, so the
            // rate depends on that single period's payment.
            return ur.DiskontsatzTV(ur.Zahlung(ur.TVPeriod));
        }
        #endregion
    }
}
