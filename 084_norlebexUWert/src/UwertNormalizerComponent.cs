/*
 * Installs the normalizer for each alternative period: interest expense with fluctuation, general
 * retention and handling of negative bank liabilities. The interest component is built on the
 * first CreateEffects call and then shared by all periods and alternatives. When UAE is active,
 * alternatives in the upper half also get a reset effect and results for SpritzeKumuliert, the
 * UAEDauer source, EKB_Spritze and eigenkapitalwirtschaftlichbereinigt. Where bilanzgewinn is not
 * writeable, those alternatives use UeberschuldungsAusgleich as retention.
 */
using norlebex.Risikofaktor;
using norlebex.Jitter;
using norlebex.KreditSpiegel;
using norlebex.Massnahmen;
using teldarel.data;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Fluctuation;
// using Evdavik.Fluctuation.Calibration;
using Evdavik.Properties;
using Evdavik.Services;
using Evdavik.Sim;

namespace norlebex.UWert
{
    public class UwertNormalizerComponent : SimComponent
    {
        #region Fields

        private UAEDauer m_uad;
        protected ZinsaufwandMitSchwankung m_zinsaufwand;
        private int m_MaxPeriods;
        private SimulationContext m_context;
        #endregion

        #region Public Methods and Operators

        public override void CreateComponent(SimSetup setup)
        {
            // The static setup hook of the interest class runs first. The context and period count
            // are kept for building the interest component later.
            ZinsaufwandMitSchwankung.OnCreateComponent(setup);
            m_context = setup.Context;
            m_MaxPeriods = setup.MaxPeriods;
        }

        private ZinsaufwandMitSchwankung Zinsaufwand(FluctuationImpactEffect fie)
        {
            // Interest rates per period are the planned implied rates for the first n periods,
            // followed by the last planned rate repeated. Example: 3 plannings and 5 periods give
            // [r0, r1, r2, r2, r2]. At least one planning is expected, since the accessor comes
            // from the first one.
            double[] zinssatze = new double[m_MaxPeriods];
            IRDoc rd = m_context.Get<IRDoc>(Ctx.RDoc);
            IPropertyAccessor<double> zins = rd.planungen[0].Template.SafeAccessorOf<double>("ImpliziterZinssatz");
            int n = System.Math.Min(rd.planungen.Length, m_MaxPeriods);
            for (int i = 0; i < n; i++)
                zinssatze[i] = rd.planungen[i][zins];
            for (int i = n; i < m_MaxPeriods; i++)
                zinssatze[i] = zinssatze[n - 1];
            double maxlimi;
            // The liquidity cap comes from the MaxLimit member if present, otherwise from the plan
            // parameters; with neither, the call throws.
            if(rd.doc.Member.ContainsKey(KS.MaxLimit.ID))
            {
                maxlimi = rd.doc.Get<double>(KS.MaxLimit);
            }
            else if(rd.doc.Member.ContainsKey(JA.PLANPARAMETER.ID))
            {
                maxlimi = rd.doc.PlanParameter().maxlimi;
            }
            else
                throw new System.InvalidOperationException(string.Format("{0} fehlt", KS.MaxLimit.ID));
            // The fluctuation accessor is resolved per template through the impact effect passed
            // in.
            m_zinsaufwand = new ZinsaufwandMitTilgung(zinssatze, template => (fie.ReadOnlyAccessorOf(template, Schwankung.zins.ID)),maxlimi);
            return m_zinsaufwand;
        }
        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            // m_zinsaufwand is created on the first call, using that period's fluctuation impact
            // effect, and is reused for every later alternative and period.
            ini.Normalizer = new Normalizer
            {
                ComputeZinsaufwand = m_zinsaufwand ?? Zinsaufwand(ini.FindEffect<FluctuationImpactEffect>()),
                Thesaurierung=new GeneralThesaurierung(),
                NegativeBankverbindlichkeiten = new GeneralNegativeBankverbindlichkeiten(new NegativeBVJARelation())
            };

            // With UAE off, or for the lower half of the alternatives (with 4 alternatives,
            // indices 0 and 1), the general retention stays only if bilanzgewinn is writeable;
            // otherwise it is removed.
            if (!UWertFrame.UAE || ini.Alternative < setup.MaxAlternatives / 2)
            {
                if (setup.PrepareTemplate.SimTemplate.AccessorOf("bilanzgewinn").Writeable)
                    return;
                ((Normalizer)ini.Normalizer).Thesaurierung = null;
                return;
            }
            ini.AddEffect(new UAEReset() { Rank = 0 });
            
            int kapInterval = setup.Context.Get<IRDoc>(Ctx.RDoc).doc.ACParam().KapInterval;

            // One UAEDauer instance is shared across all periods and alternatives, built with the
            // interval seen on the first call.
            if (m_uad == null)
                m_uad = new UAEDauer(kapInterval);
            // These results are filed under the alternative index lowered by 2.
            ResultRequest rr = new ResultRequest("SpritzeKumuliert", ini.Period, ini.Alternative - 2) { Field = { MitQuantilen = true, MitMittelwert = true, MitVerteilung = true, ReverseNiveau = false } };
            ini.ResultInitializer.AddResult(rr);
            // The duration result reaches kapInterval periods back and is filed there. With
            // kapInterval 3, period 5 reports at period 2, and periods below 3 report none.
            if (ini.Period >= kapInterval)
            {
                rr = new ResultRequest(name = ((IValueSource<double>)m_uad).Name, ini.Period - kapInterval, ini.Alternative - 2) { Field = { MitQuantilen = true, MitMittelwert = true, MitVerteilung = true, ReverseNiveau = false }, Source = m_uad };
                ini.ResultInitializer.AddResult(rr);
            }
            rr = new ResultRequest("EKB_Spritze", ini.Period, ini.Alternative - 2) { Field = { MitQuantilen = true, MitMittelwert = true, MitVerteilung = true, ReverseNiveau = false } };
            ini.ResultInitializer.AddResult(rr);
            ini.ResultInitializer.AddResult("eigenkapitalwirtschaftlichbereinigt",ini);
            // For upper-half alternatives, a non-writeable bilanzgewinn gets
            // UeberschuldungsAusgleich as retention, while a writeable one keeps the general
            // retention.
            if (!setup.PrepareTemplate.SimTemplate.AccessorOf("bilanzgewinn").Writeable)
                ((Normalizer)ini.Normalizer).Thesaurierung = new UeberschuldungsAusgleich();
        }
        #endregion
    }

}
