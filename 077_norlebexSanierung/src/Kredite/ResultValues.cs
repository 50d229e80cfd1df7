/*
 * Supplies a result value that hands out a fixed value, drop-zone helpers that each find exactly
 * one full-buffered condition item or full vector item, and a plan-year modification that adjusts
 * equity for the restructuring. EKModifikationMember wraps four document parts in SetDocument and,
 * in Compute, builds an EKModParameter from their contents. SetDocument must run before Compute,
 * because the wraps stay null until then. EKModParameter totals one AbloeseParameter per
 * balance-sheet date when it is constructed. Its Apply then adds those totals, the investor and
 * shareholder flows and the after-tax restructuring costs to a year's "gezKapital" item.
 */
using System;
using System.Linq;
using norlebex.Sanierung;
using teldarel.data;
using Evdavik.Algebra;
using Evdavik.Aggr;
using Evdavik.BaseData;
using Evdavik.Documents;
using Evdavik.DropZone;
using Evdavik.Properties;
namespace norlebex.Sanierung.Kredite
{

    /// <summary>
    /// Each Update passes the same stored value to the copy delegate given to the base class.
    /// </summary>
    public class ConstantValue<T> : _ResultValue<T>
    {
        readonly T m_value;
        public ConstantValue(T value, CopyValue<T> copy)
            : base(copy)
        { m_value = value; }
        public override void Update()
        {
            m_copy(m_value);
        }
    }

    public static class DropZoneExtension
    {
        /// <summary>
        /// The condition is returned directly if it is already full-buffered. Otherwise its
        /// Elements must hold exactly one full-buffered item: none throws, and a second one throws
        /// as soon as it is met.
        /// </summary>
        public static ConditionItemFullBuffered ConditionItem(this DropZone dropZone, IResultName name)
        {
            var a = dropZone.Condition(name);
            if (a is ConditionItemFullBuffered)
                return (ConditionItemFullBuffered)a;
            ConditionItemFullBuffered abortItem = null;
            foreach (var item in a.Elements)
            {
                if (item is ConditionItemFullBuffered)
                {
                    if (abortItem != null)
                        throw new InvalidOperationException("TargetConditionList has more than one FullBufferedItems for abortcondition");
                    abortItem = (ConditionItemFullBuffered)item;

                }
            }
            return abortItem ?? throw new InvalidOperationException("TargetConditionList has not FullBufferedItems for abortcondition");

        }
        /// <summary>
        /// Follows the same pattern for FullItem. SingleOrDefault throws if two or more elements
        /// are FullItem, the null-coalescing throw handles none, and an empty element list fails in
        /// the else branch.
        /// </summary>
        public static FullItem VectorItem(this DropZone dropZone, IResultName name)
        {
            var temp = dropZone[name];
            if (temp is FullItem)
                return (FullItem)temp;
            var l = temp.Elements;
            if (l.Length >= 1)
            {
                FullItem iFullItem = (FullItem)l.SingleOrDefault(x => x is FullItem);
                return iFullItem ?? throw new InvalidOperationException("TargetList has no ore more than one FullItem");
            }
            else
                throw new InvalidOperationException("no FullItem");
        }

    }


    /// <summary>
    /// Projektspezifische Sonderbehandlungen bei Modifikation vom Planjahresabschluss.
    /// 
    /// </summary>
    public class EKModifikationMember : Evdavik.Documents.IComputedMember<IPeriodModification>
    {


        /// <summary>
        /// These wraps are assigned only in SetDocument, and Compute reads their Content.
        /// </summary>
        FastWrap<norlebex.KreditSpiegel.Kreditinventar> kki;
        FastWrap<Jahresabschluesse> plan;
        FastWrap<norlebex.Risikofaktor.Faktoreninventar> rf;
        FastWrap<SaniData> sd;

        #region IComputedMember<IPeriodModification> Members

        public IPeriodModification Compute()
        {

            // Interest parameters are built from the risk-factor inventory and the plan
            // statements. The combined credit inventory supplies the credits whose restructuring
            // effects are summed.
            return new EKModParameter(sd.Content.SaniParameter, new norlebex.KreditSpiegel.ZinsParam(rf.Content,plan.Content), kki.Content);

        }

        public void SetDocument(IDocument doc)
        {
            sd = Sani.Data.Wrap(doc);
            rf= norlebex.Risikofaktor.RF.RFI.Wrap(doc);
            kki=new SafeWrap<norlebex.KreditSpiegel.Kreditinventar>(doc, "NORLEBEX.KombiKredite");
            plan = JA.PLANJAHRESABSCHLUESSE.Wrap(doc);
        }

        #endregion
    }
    public class EKModParameter : IPeriodModification
    {
        private readonly AbloeseParameter[] AbloeseParameter;
        protected norlebex.Sanierung.SaniParameter sp;
        public EKModParameter(norlebex.Sanierung.SaniParameter sp, norlebex.KreditSpiegel.ZinsParam z,  norlebex.KreditSpiegel.Kreditinventar kki)
        {
            this.sp = sp;
            // Slot i pairs balance-sheet date i with interval i, so Bilanzintervalle needs at
            // least as many entries as Bilanzstichtage.
            AbloeseParameter = new AbloeseParameter[z.Bilanzstichtage.Length];
            for (int i = 0; i < z.Bilanzstichtage.Length; i++)
            {
                AbloeseParameter[i] = Update(i, z.Bilanzintervalle[i], z, kki);
            }
        }

        #region IPeriodModification Members

        public void Apply(Evdavik.Properties.PropertyProvider jahr, ModificationContext context)
        {
            // Only years whose template defines "gezKapital" are changed; every other year is left
            // as it is.
            if (jahr.Template.GetTemplate("gezKapital") != null)
            {
                for (int i = 0; i < AbloeseParameter.Length; i++)
                {
                    // The effect is cumulative: every interval starting on or before this year's
                    // start date adds its modification. With three intervals of which the first
                    // two have started, two modifications are added. The cast throws if jahr is
                    // not a Jahresabschluss.
                    if (AbloeseParameter[i].m_int.anfang <= ((Jahresabschluss)jahr).startdate)
                    {
                        jahr.GrowItemAdditive("gezKapital", EigenkapitalModifikation(AbloeseParameter[i]));
                    }
                }
                // The investor's equity contribution, minus the shareholder inflow, is added in
                // every modified year.
                jahr.GrowItemAdditive("gezKapital", sp.EKZInvestor - sp.ZuflussGesellschafter);
                // The restructuring's costs are an expense of the year it begins in; the equity
                // lacks them, after tax, from then on.
                if (AbloeseParameter[0].m_int.anfang == ((Jahresabschluss)jahr).startdate)
                    jahr["aoErgebnis"] -= sp.Beratung + sp.Sonstiges;
                jahr.GrowItemAdditive("gezKapital", -(sp.Beratung + sp.Sonstiges) * (1 - sp.SaniSteuersatz));
            }
        }
        /// <summary>
        /// A waiver raises equity only when it is positive, and then only after tax. Settlement
        /// sums and special repayments lower equity. For example, Verzicht 100, tax rate 0.3,
        /// Abloese 20 and Sondertilgung 10 give 70 − 20 − 10 = 40. A negative waiver with the same
        /// other values gives −30.
        /// </summary>
        private double EigenkapitalModifikation(AbloeseParameter ap)
        {
            return Math.Max(ap.Verzicht_alle, 0) * (1 - sp.SaniSteuersatz) - ap.AbloeseSumme_alle - ap.SondertilgungAusInstrumenten_alle;
        }
        public bool IsEmpty()
        {
            // This modification never reports itself as empty.
            return false;
        }

        #endregion

        /// <summary>
        /// Builds the totals for one interval by feeding every credit in the inventory into Sum.
        /// </summary>
        AbloeseParameter Update(int year, norlebex.Divers.Interval interval, norlebex.KreditSpiegel.ZinsParam z,  norlebex.KreditSpiegel.Kreditinventar kki)
        {
            AbloeseParameter result = new AbloeseParameter(interval);

            foreach (var k in kki.kredite)
            {
                result.Sum(k, z);
            }

            return result;
        }
    }
}
