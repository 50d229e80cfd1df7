/*
 * Report formulas for a DCF model: the inherited Modell is read as a UWDCF, and its
 * Unternehmenswert serves as the fundamental value with tax.
 */
using norlebex.UWert;
using System.Windows.Forms;
// using norlebex.UWert.Werkzeuge;
// using norlebex.UWert.Presentation.Werkzeuge;
using Evdavik.Basics;
namespace norlebex.UWert.Reports
{
    public abstract class FormulasDCF : Formulas
    {
        /// <summary>
        /// Direct cast, so it throws InvalidCastException when Modell is not a UWDCF.
        /// </summary>
        public UWDCF uf => (UWDCF)Modell;
        public FormulasDCF(UWDocument doc, int mix) : base(doc, mix)
        {
        }
        public double FundamentalerWertMitSteuer()
        {
            return uf.Unternehmenswert();
        }
    }
}
