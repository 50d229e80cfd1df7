using System;
using System.CodeDom.Compiler;
using Evdavik;
using Evdavik.Destiny;
using Evdavik.Distribution;
using norlebex.Risiken;
using Int = Evdavik.Int<Evdavik.Destiny.Dispenser>;

namespace Dravonix
{
    /// <summary>
    /// Converts an imported Dravonix risk (DravonixCommands) for the Dravonix frame: with the risk's
    /// SimultanWkt the financial loss (scenario 0) occurs and is booked on the risk position and on
    /// the department's field "__AO__"+DravonixAbteilung; in the same draw the reputation index
    /// (scenario 1) goes to "RWReputation", which ReputationsFunction turns into the simulated
    /// reputation index. Risks flagged DoNotUse are left out; with mitMassnahme the deltas of an
    /// enabled DravonixMassnahme are applied.
    /// </summary>
    public class DravonixRiskConverter : IRiskConverter
    {
        readonly bool m_mitMassnahme;

        /// <param name="data">the document's Dravonix settings (the conversion itself needs none of them)</param>
        /// <param name="mitMassnahme">apply the deltas of the risks' enabled measures</param>
        public DravonixRiskConverter(DravonixData data, bool mitMassnahme)
        {
            m_mitMassnahme = mitMassnahme;
        }

        public SimRisiko[] Convert(teldarel.data.Risiko risiko)
        {
            if (risiko.DoNotUse || risiko.schaeden == null || risiko.schaeden.Count == 0 || !risiko.schaeden[0].HatSchaden)
                return new SimRisiko[0];
            var m = m_mitMassnahme && risiko.DravonixMassnahme != null && risiko.DravonixMassnahme.enabled ? risiko.DravonixMassnahme : null;
            var fin = risiko.schaeden[0].Damage.CreateDistribution();
            // the measure shifts the triangle or interval of the import by its deltas
            if (m != null && risiko.schaeden[0].Damage.PickedIllustration is IllustrateDreieck d)
                fin = TriangularDistribution.Create(d.Min + m.DeltaFinanzMin, d.Mod + m.DeltaFinanzPlan, d.Max + m.DeltaFinanzMax);
            else if (m != null && risiko.schaeden[0].Damage.PickedIllustration is IllustrateUniform u)
                fin = UniformDistribution.Create(u.Min + m.DeltaFinanzMin, u.Max + m.DeltaFinanzMax);
            double p = Math.Max(0.0, Math.Min(1.0, risiko.SimultanWkt + (m?.DeltaEintritt ?? 0.0)));
            IDistribution rep = risiko.schaeden.Count > 1 && risiko.schaeden[1].HatSchaden ? risiko.schaeden[1].Damage.CreateDistribution() : null;
            if (rep != null && m != null && risiko.schaeden[1].Damage.PickedIllustration is IllustrateDreieck r)
                rep = TriangularDistribution.Create(r.Min, r.Mod + m.DeltaReputation, r.Max + m.DeltaReputation);
            return new SimRisiko[] { new DravonixRisiko(risiko, OccurenceDistribution.Create(fin, p, 0.0), rep) };
        }
    }

    /// <summary>A Dravonix risk: one random number for the financial loss, one for the simultaneous reputation loss.</summary>
    public class DravonixRisiko : SimRisiko
    {
        readonly IAllocator m_finanz;
        readonly IAllocator m_reputation;
        readonly string m_abteilung;

        public DravonixRisiko(teldarel.data.Risiko risiko, IDistribution finanz, IDistribution reputation)
        {
            Common = new UserRisk(risiko.titel ?? risiko.DravonixID, risiko.id ?? risiko.DravonixID ?? risiko.titel);
            m_abteilung = risiko.DravonixAbteilung;
            m_finanz = new GenericAllocator(finanz);
            if (reputation != null)
                m_reputation = new SimultanAllocator(reputation, m_finanz);
        }

        public override Int DispenserIndex => m_finanz.Index;
        public override bool MultipleSchaeden => false;
        public override bool SimultaneSchaeden => m_reputation != null;
        public override int ImpactCount => m_reputation == null ? 1 : 2;
        public override bool IsEmpty => false;

        public override long RecommendedSample(out double possibility, out int loops)
        {
            possibility = 0.0;
            loops = 0;
            return 0L;
        }

        public override void RegisterSchaden(DestinyComposer RNP, int MaxYears)
        {
            string label = "_aorisiko_" + Common.PublicID;
            m_finanz.Index = RNP.RegisterA(m_finanz, Destiny.Drawing.PerPeriod, label);
            RNP.Groups.AddDispenserLabel(m_finanz.Index, label, Common.Label ?? label, "Risikokatalog", false);
            DestinyNames = new[] { label };
            if (m_reputation != null)
            {
                // registered after the financial loss, so its draw of the period is there already
                m_reputation.Index = RNP.RegisterA(m_reputation, Destiny.Drawing.PerPeriod, label + "_rep");
                DestinyNames = new[] { label, label + "_rep" };
            }
            if (m_impacts != null)
            {
                m_impacts[0].Randomindex = m_finanz.Index;
                if (m_reputation != null) m_impacts[1].Randomindex = m_reputation.Index;
            }
        }

        protected override void DoPrepareImpact()
        {
            var finanz = new PrepareRiskImpact(this, m_finanz.Index, new[] {
                new RisikoWirkung(Risikoposition?.Invoke()?.Name ?? teldarel.data.Risikoinventar.Risikoposition, 1.0, ImpactType.add),
                new RisikoWirkung("__AO__" + m_abteilung, 1.0, ImpactType.add) });
            m_impacts = m_reputation == null ? new[] { finanz }
                : new[] { finanz, new PrepareRiskImpact(this, m_reputation.Index, new[] { new RisikoWirkung("RWReputation", 1.0, ImpactType.add) }) };
        }

        public override void Dump(IndentedTextWriter writer)
            => writer.WriteLine("Dravonix-Risiko {0} ({1}): Zufallszahl #{2}, Reputation #{3}", Common.Label, m_abteilung, m_finanz.Index, m_reputation?.Index);

        /// <summary>Draws the reputation loss only in the draws where the financial loss occurred (non-zero).</summary>
        class SimultanAllocator : GenericAllocator
        {
            readonly IAllocator m_occurs;
            public SimultanAllocator(IDistribution distribution, IAllocator occurs) : base(distribution) { m_occurs = occurs; }
            public override AllocationType AllocationType => AllocationType.Drawing;
            public override AllocationSkill GetAllocationSkill(AllocationType type, IDispensation disp)
                => new AllocationSkill(AllocationType.Drawing, rp => rp[((IAllocator)this).Index] = rp[m_occurs.Index] != 0.0 ? m_distribution.Draw() : 0.0);
        }
    }
}
