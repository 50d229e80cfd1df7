/*
 * Turns planned debt waivers on credits that are not Haftungskredit into simulation actions for
 * alternative 1. VerzichtComponent loads the rate parameters and credit inventory in
 * CreateComponent. CreateEffects then registers three EffectVerzichte: one for house-bank waivers,
 * one for other-bank waivers, and one for the combined total in NBVMinderung. In each
 * regular-stage period an effect sums its credits' proceeds for the balance interval, keeping euro
 * amounts as one figure and foreign amounts as separate entries. The resulting action writes the
 * euro total plus the converted foreign amounts into its target for the simulated period.
 */
using System;
using System.Collections.Generic;
using System.Linq;
// using BaseData;
using teldarel.data;
using norlebex.Divers;
using norlebex.KreditSpiegel;
using static norlebex.KreditSpiegel.Kreditphasen;
using norlebex.Risikofaktor;
using norlebex.Sanierung;
// using norlebex.uprofil.data;
// using norlebex.uprofil.data.Aichi;
// using norlebex.Risiken.XSDSimAdapter;
using Evdavik.Aggr;
using Evdavik.BaseData;
using Evdavik.Documents;
using Evdavik.Properties;
using Evdavik.Sim;
// using norlebex.uprofil.data.Timetable;
using norlebex.Risiken;

namespace norlebex.Sanierung.Kredite {
    public class VerzichtComponent : SimComponent {
        /// <summary>
        /// z and kredite are set only in CreateComponent, so CreateEffects relies on it having run
        /// first; Where on a null kredite throws.
        /// </summary>
        ZinsParam z;
        IEnumerable<BaseKredit> kredite;
        public override void
            CreateEffects(SimSetup setup, AlternativePeriod ini) {
            // Effects are added only for alternative 1, and only NBVMinderung is registered as a
            // result.
            if ( ini.Alternative == 1)
            {
                var faktoren =setup.Context.Get<IThreadedFaktoreninventar>(RF.TFI);
                // The two Forderungsverzicht effects split the same credits by Hausbankkredit, so
                // each credit falls into exactly one of them; NBVMinderung covers all credits with
                // the Gesamt type.
                ini.AddEffect(new EffectVerzichte("Sum_VerzichteHausBank", kredite.Where(x=>x.Hausbankkredit), z, ErlassType.Forderungsverzicht,faktoren));
                ini.AddEffect(new EffectVerzichte("Sum_VerzichteFremdBank", kredite.Where(x=>!x.Hausbankkredit),z,ErlassType.Forderungsverzicht,faktoren));
                ini.AddEffect(new EffectVerzichte("NBVMinderung", kredite, z,ErlassType.Gesamt,faktoren));
                ini.ResultInitializer.AddResult("NBVMinderung" , ini);
            }
        }

        public override void CreateComponent(SimSetup setup) {
            KreditDoc kd = setup.Context.Get<KreditDoc>(KS.KreditDoc);

            this.z = kd.ZinsParam();
            Kreditinventar kreditinventar = (Kreditinventar)setup.Context.Get<IDocument>(Ctx.Document)["NORLEBEX.KombiKredite"];
            kreditinventar.ApplyInstrumenteMix(z, Mix.KreditInstrumente);
            // Where is deferred, so this filter and the Hausbankkredit filters in CreateEffects
            // run again each time an effect enumerates its credits.
            kredite = kreditinventar.kredite.Where(x=>!x.Haftungskredit);
        }
    }
    public class EffectVerzichte : Effect {
        private string m_target;
        private IThreadedFaktoreninventar m_faktoren;
        private IEnumerable<BaseKredit> m_kredite;
        ZinsParam zp;
        ErlassType m_type;
        public EffectVerzichte(string target, IEnumerable<BaseKredit> kredite,ZinsParam z,ErlassType type,IThreadedFaktoreninventar faktoren)
        {
            m_target       = target;
            m_faktoren     = faktoren;
            m_kredite      = kredite;
            m_type = type;
            zp = z;
        }

        public override IAction CreateStagedAction(ActionCreateParam param) {
            // Only the regular stage produces an action; null means no action for this period.
            if(param.stage != StageID.regular)
            { return null; }
            double summeeuro = 0;
            var betraege = new List<Waehrungsbetrag>(); 
            Interval interval = zp.Bilanzintervalle[param.period];
            foreach (BaseKredit kredit in m_kredite) {
                double tempsum = kredit.Kreditphasen.Sanierungserloes(interval,this.zp,m_type);
                if (tempsum != 0) {
                        // A missing or empty currency counts as euro and is summed directly. Any
                        // other code becomes a Waehrungsbetrag whose rate comes from this thread's
                        // factor inventory, and it is converted later, when the action runs.
                        if (string.IsNullOrEmpty(kredit.waehrung) || kredit.waehrung == "EUR") {
                        summeeuro += tempsum;
                    }
                    else {
                            betraege.Add(new Waehrungsbetrag(kredit.bezeichnung,param.CreateCompetence(),tempsum,NonEuro.CreateKurs(kredit.waehrung,this.m_faktoren[param.thread])));
                        
                        }
                }
            }
            // Credits with zero proceeds are skipped. A negative euro sum with no foreign amounts
            // gives null: for example, euro proceeds of 100 and -130 sum to -30 and produce no
            // action.
            if(summeeuro > 0 || betraege.Count > 0)
            { 
                // When foreign amounts exist, ActionVerzicht is used so they are converted at run
                // time; otherwise ActionVerzichtEmpty writes only the euro sum.
                return betraege.Count!=0? (IAction) new ActionVerzicht(this.m_target,betraege.ToArray(), summeeuro,param.CreateCompetence()):new ActionVerzichtEmpty(this.m_target,summeeuro,param.CreateCompetence());
            }
            else
            {
                return null;
            }
        }

        public override void Claim(EffectedPositions ep) {
            ep.Add(m_target, op.write);
        }
    }


    public class Waehrungsbetrag{
        protected readonly Competence m_competence;
        protected internal readonly IKurs m_currency;
        protected readonly int m_year;
        protected readonly string m_name;
        protected readonly double m_native;

        public Waehrungsbetrag(string name, Competence competence, double amount, IKurs currency)
        {
            this.m_name=name;
            this.m_competence=competence;
            // The conversion year is fixed from the competence's period at construction, and EUR()
            // always converts for that year.
            this.m_year=competence.period;
            this.m_native=amount;
            this.m_currency=currency;
        }

        public double Native()
        {
            return this.m_native;
        }

        public double EUR()
        {
            return this.m_currency.ConvertToEUR(this.m_native,this.m_year);
        }

       
    }

    public class ActionVerzichtEmpty : IAction{
        private IPropertyAccessor<double> i_target;
        private readonly double m_fixeuro;
        private readonly string m_target;

        public ActionVerzichtEmpty(
            string target,
            double fixeuro,
            Competence competence)
        {
            this.m_target=target;
            this.m_fixeuro=fixeuro;
            this.Competence=competence;
        }

        public ICompetence Competence
        {
            get;
        }

        public void Action(
            ActionParameter param)
        {
            // Initialize must run before Action, since i_target stays null until then; the fixed
            // euro sum overwrites the target value for the simulated period.
            this.i_target[param.simperiod]=this.m_fixeuro;
        }

        public void Initialize(
            ActionParameter param)
        {
            this.i_target=param.SimTemplate.SafeWriteableAccessorOf<double>(this.m_target);
        }
    }

    public class ActionVerzicht : IAction {
        private IPropertyAccessor<double> i_target;
        private readonly Waehrungsbetrag[] betraege;
        private readonly double m_fixeuro;
        private readonly string m_target;
        private readonly ICompetence m_competence;

        public ActionVerzicht(
            string target,
            Waehrungsbetrag[] betraege,
            double fixeuro,
            Competence competence) {
            this.m_target=target;
            this.betraege=betraege;
            this.m_fixeuro=fixeuro;
            this.m_competence=competence;
        }

        public ICompetence Competence
        {
            get
            {
                return this.m_competence;
            }
        }

        public void Action(
            ActionParameter param) {
            double sumeur = 0;
            for(int index = 0;index<betraege.Length;index++)
                sumeur += betraege[index].EUR();
            // Foreign amounts are converted again on every call and added to the euro sum; for
            // example, amounts converting to 900 and 40 plus 50 euro write 990.
            this.i_target[param.simperiod]=sumeur+this.m_fixeuro;
        }

        public void Initialize(
            ActionParameter param) {
            this.i_target=param.SimTemplate.SafeWriteableAccessorOf<double>(this.m_target);
        }
    };
}
