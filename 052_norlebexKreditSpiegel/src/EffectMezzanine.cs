/*
 * Represents a mezzanine instrument with a nominal, yearly shares, a debt share and a rollup and a
 * cash-coupon rate between a begin and an end year. At the regular stage it builds one
 * ActionMezzanine per thread, resolving both rates against that thread's risk factors anchored at
 * beginyear; other stages get no action. Claim sets other liabilities, non-dispo interest and
 * long-term bank debt.
 */
using norlebex.Divers;
using norlebex.KreditSpiegel;
using norlebex.Risikofaktor;
using Evdavik.Numerics;
using Evdavik.Properties;
using Evdavik.Sim;
using System.CodeDom.Compiler;

namespace norlebex.KreditSpiegel
{
    public class EffectMezzanine : Evdavik.Sim.Effect
    {
        /// <summary>
        /// First year of the instrument; also the anchor year for both rate curves.
        /// </summary>
        internal readonly int beginyear;
        internal readonly ZinsDefinition cashcoupon;
        internal readonly int endyear;
        internal readonly double fremdkapitalanteil;
        internal readonly double nominal;
        /// <summary>
        /// Risk factors indexed by thread; read only in CreateStagedAction.
        /// </summary>
        protected IThreadedFaktoreninventar rf;
        internal readonly ZinsDefinition rollup;
        internal readonly double[] yearshare;

        public EffectMezzanine(string currency, IThreadedFaktoreninventar rf, double nominal,
            double[] yearshare, double fremdkapitalanteil, ZinsDefinition rollup, ZinsDefinition cashcoupon, int beginyear, int endyear)
        {
            this.nominal = nominal;
            this.yearshare = yearshare;

            this.rf = rf;
            this.rollup = rollup;
            this.cashcoupon = cashcoupon;
            this.fremdkapitalanteil = fremdkapitalanteil;
            this.endyear = endyear;
            this.beginyear = beginyear;
        }

        public override Evdavik.Sim.IAction CreateStagedAction(Evdavik.Sim.ActionCreateParam param)
        {
            if (param.stage == Evdavik.Sim.StageID.regular)
            {
                // Both rates are built anew for each call, from the risk factors of the thread in
                // the parameter.
                return new ActionMezzanine(this, rf[param.thread], param.thread, param.alternative, KZinsHelper.KreditZins(rollup,rf[param.thread],beginyear), KZinsHelper.KreditZins(cashcoupon, rf[param.thread],beginyear));
            }
            else
            {
                return null;
            }
        }

        public override void Dump(IndentedTextWriter writer)
        {
            base.Dump(writer);
            writer.WriteLine("Rollup-Zins: " + rollup.ToString());
            writer.WriteLine("CashCoupon-Zins: " + cashcoupon.ToString());
            writer.WriteLine("Fremdkapital-Anteil: " + fremdkapitalanteil);
            writer.WriteLine("Jahres-Anteile: " + DumpObject.ArrayToString(yearshare, "0.##", "; "));
            writer.WriteLine("erstes Jahr: " + beginyear);
            writer.WriteLine("letztes Jahr: " + endyear);
        }

        public override void Claim(Evdavik.Properties.EffectedPositions ep)
        {
            base.Claim(ep);
            ep.Add("sonstPassiva", op.set);
            ep.Add("zinsaufwendungenNonDispo", op.set);
            ep.Add("langfristigeBankverbindlichkeiten", op.set);
        }
    }
}
