using System.Linq;

namespace teldarel.func
{
    /// <summary>
    /// An insurance contract as the simulation applies it to single losses: each loss above the
    /// deductible (Selbstbehalt) is paid up to the cover (Deckungssumme).
    /// </summary>
    public abstract class Versicherung
    {
        protected readonly double m_deckung, m_selbstbehalt;
        public Evdavik.Sim.Competence Competence { get; } = new Evdavik.Sim.Competence();

        protected Versicherung(double deckungssumme, double selbstbehalt)
        {
            m_deckung = deckungssumme;
            m_selbstbehalt = selbstbehalt;
        }

        /// <summary>What the contract pays for one loss (0 for gains or losses within the deductible).</summary>
        public virtual double Leistung(double schaden) => System.Math.Min(System.Math.Max(schaden - m_selbstbehalt, 0.0), m_deckung);

        /// <summary>Starts a new simulated year.</summary>
        public virtual void Reset() { }
    }

    /// <summary>Covers each risk on its own, without a yearly limit.</summary>
    public class SingleRiskVersicherung : Versicherung
    {
        public SingleRiskVersicherung(double deckungssumme, double selbstbehalt) : base(deckungssumme, selbstbehalt) { }
    }

    /// <summary>Covers several risks; all payments of one year together are limited by the maximum indemnity.</summary>
    public class MultiRiskVersicherung : Versicherung
    {
        public readonly int vid;
        protected readonly double m_hoechstentschaedigung;
        protected double m_gezahlt;

        public MultiRiskVersicherung(int vid, double deckungssumme, double selbstbehalt, double hoechstentschaedigung) : base(deckungssumme, selbstbehalt)
        {
            this.vid = vid;
            m_hoechstentschaedigung = hoechstentschaedigung;
        }

        public override double Leistung(double schaden)
        {
            double l = System.Math.Min(base.Leistung(schaden), System.Math.Max(0.0, m_hoechstentschaedigung - m_gezahlt));
            m_gezahlt += l;
            return l;
        }

        public override void Reset() => m_gezahlt = 0.0;
    }
}

namespace norlebex.Risiken
{
    /// <summary>The insurances of one thread; reset at the start of each simulated year.</summary>
    public class SimVersicherungen
    {
        public readonly teldarel.func.Versicherung[] Versicherungen;
        public readonly Evdavik.Sim.Competence Competence;

        public SimVersicherungen(teldarel.func.Versicherung[] versicherungen, Evdavik.Sim.Competence competence)
        {
            Versicherungen = versicherungen;
            Competence = competence;
        }

        public void Reset()
        {
            foreach (var v in Versicherungen) v.Reset();
        }
    }

    /// <summary>Applies the insurances covering one risk, in order, to a loss.</summary>
    public class InsuranceApplicator
    {
        protected readonly teldarel.func.Versicherung[] m_versicherungen;

        protected InsuranceApplicator(teldarel.func.Versicherung[] versicherungen) { m_versicherungen = versicherungen; }

        public static InsuranceApplicator Create(teldarel.func.Versicherung[] versicherungen) => new InsuranceApplicator(versicherungen ?? new teldarel.func.Versicherung[0]);

        public bool IsEmpty => m_versicherungen.Length == 0;

        /// <summary>The loss left after the insurances paid.</summary>
        public double Apply(double schaden)
        {
            double rest = schaden;
            foreach (var v in m_versicherungen)
            {
                if (rest <= 0) break;
                rest -= v.Leistung(rest);
            }
            return rest;
        }
    }
}
