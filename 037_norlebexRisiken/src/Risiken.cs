using System.CodeDom.Compiler;

using Evdavik.Destiny;
using teldarel.func;
// using norlebex.uprofil.data;
using Evdavik;
using Evdavik.Properties;
using Int = Evdavik.Int<Evdavik.Destiny.Dispenser>;
using System;

//  Code für einen Risikokatalog
//  Idee: 
//  Definiere unbhängige Risiken als Double-Indikatoren. 
//  1, wenn ein Risiko eintritt, sonst 0.
//  Durch Addieren von Zufallsrealisierungen von Risiken erhält man andere Verteilungen (Risiken).

namespace norlebex.Risiken
{
    /// <summary>
    /// Public Metadaten für ein Einzelrisiko selbst
    /// </summary>
	public class UserRisk  
	{
        /// <summary>
        /// Null means valid in every year; see Valid.
        /// </summary>
        public readonly ValidForYearFunc ValidForYear; // nur bei Bedarf zu belegen, ist bei Bedarf kartesische Risiko
        /// <summary>
        /// Eine Risikobeschreibung für den Nutzer/im Ausdruck
        /// </summary>
        public readonly string Label;
        /// <summary>
        /// Ein interner Identifikator zur Übergabe in Grafiken
        /// </summary>
        public readonly string PublicID;

        /// <summary>
        /// Konstruktor für ein globales Risiko
        /// </summary>
        public UserRisk(string label, string id)
        {
            this.Label = label;
            // The public id is required because it forms the dispenser label in RegisterSchaden.
            this.PublicID = id ?? throw new System.ArgumentException($"Risk {label} has no public id");
        }
        /// <summary>
        /// Konstruktur für ein kartesisches Risiko
        /// </summary>
        public UserRisk(string label, string id, ValidForYearFunc validForYear, ValidForYearFunc validForAlternative)
        {
            this.Label = label;
            this.PublicID = id ?? throw new System.ArgumentException($"Risk {label} has no public id");
            this.ValidForYear = validForYear;
            this.ValidForAlternative = validForAlternative;
        }
        /// <summary>
        /// Gültigkeitstest; auch für globale Risiken setzbar
        /// </summary>
        public bool Valid(int year, int alternative)
        {
            // A negative year or alternative skips that check, and a missing validator counts as
            // valid, so a global risk is valid everywhere.
            return (year < 0 || ValidForYear == null || this.ValidForYear(year)) && (alternative < 0 || ValidForAlternative == null || this.ValidForAlternative(alternative));
        }
        /// <summary>
        /// Kapselt die einzelnen Validatoren zusammen
        /// </summary>
        public bool ValidForAll => this.ValidForYear == null && this.ValidForAlternative == null;

        /// <summary>
        /// Gültigkeit je Alternative; nur bei Bedarf zu belegen
        /// </summary>
        public ValidForYearFunc ValidForAlternative { get; set; }
    }
    /// <summary>
    /// Definition für ein Risiko, ist entweder ein Einzelereignis oder ein Teilportfolio.
    /// Letzteres kann wiederum in Explizit oder Dedektiv unterscheiden werden.
    /// </summary>
    public abstract class SimRisiko
    {
        /// <summary>
        /// Berechnet für Einzelschäden die Wirkung.
        /// </summary>
        protected RisikoWirkung[] Wirkung(ISchadensverteilung sch) => (sch as SchadenMitWirkung)?.wirkung ?? Array.Empty<RisikoWirkung>();

        /// <summary>
        /// Holt die im Rahmen einer Risikoberechnung zu übergebenden Impakts im Einzelnen zur Verfügung. Von der Methode
        /// generierte Impacts können direkt an die RNP übergeben werden.
        /// </summary>
        public Impact CreateImpact(Evdavik.Sim.Competence competence, IPrepareAdder rwa, Int randomindex, InsuranceApplicator insurance)
        {
            // MultipleSchaeden picks the impact type and insurance picks the insured variant; rwa
            // must not be null, as each branch creates an adder from it.
            if (this.MultipleSchaeden)
            {
                if (insurance != null)
                {
                    return new EffectiverVersicherterMultiplerSchaden(insurance, rwa.CreateAdder(competence.Thread), randomindex, competence);
                }
                else
                {
                    return new EffectiverMultiSchaden(rwa.CreateAdder(competence.Thread), randomindex, competence);
                }
            }
            else
            {
                if (insurance != null)
                {
                    return new EffectiverVersicherterSingleSchaden(insurance, rwa.CreateAdder(competence.Thread), randomindex, competence);
                }
                else
                {
                    return new EffectiverSingleSchaden(rwa.CreateAdder(competence.Thread), randomindex, competence);
                }
            }
        }

        /// <summary>
        /// Standardkonstruktor für ein Risiko
        /// </summary>
        protected SimRisiko()
		{
		}

        /// <summary>
        /// PositionsProvider
        /// </summary>
        public static System.Func<IPosition> Risikoposition;
        /// <summary>
        /// Holt die Indexposition der im Einzelrisiko verwendeten Zufallszahl.
        /// </summary>
        public abstract Int DispenserIndex { get; }
        /// <summary>
        /// Wirksamkeit des Risikos
        /// </summary>
        public UserRisk Common { get; protected internal set; }

        /// <summary>
        /// Liefert eine empfohlene Stichprobengröße samt Wahrscheinlichkeit und Anzahl der Durchläufe.
        /// </summary>
        public abstract long RecommendedSample(out double possibility, out int loops);

        /// <summary>
        /// Registriert das Risiko bei der internen Zufallszahlengeneratorengruppe (GKLV) 
        /// </summary>
        public abstract void RegisterSchaden(DestinyComposer RNP, int MaxYears);

        // für den Risikodebug
        public abstract void Dump(IndentedTextWriter writer);

        /// <summary>
        /// Gibt an, ob das Risiko mehrfache Schäden liefert.
        /// </summary>
        public abstract bool MultipleSchaeden { get;}
        /// <summary>
        /// Für spätere Erweiterung zum maximieren, aber noch nicht unterstützt.
        /// </summary>
        public abstract bool SimultaneSchaeden { get;}

        public abstract int ImpactCount { get; }
        public abstract bool IsEmpty { get; }
        protected abstract void DoPrepareImpact();

        public string[] DestinyNames { get; protected set; }

        protected PrepareRiskImpact[] m_impacts;
        /// <summary>
        /// Impacts are prepared lazily once; after that, RegisterSchaden refreshes their random
        /// index.
        /// </summary>
        public PrepareRiskImpact[] PrepareImpact()
        {
            if (m_impacts == null)
            {
                DoPrepareImpact();
            }
            return m_impacts;
        }
    }
    /// <summary>
    /// Allgemeiner Basiscontainer für ein Risiko.
    /// Speichert die relevanten Informationen für die Berechnung des Risikos als Schadenssumme in Summa.
    /// </summary>
    public class RisikoEinzelnOhneVersicherung : SimRisiko
	{
        /// <summary>
        /// ODM selbst
        /// </summary>
        protected readonly ISchadensverteilung m_schaden;

        /// <summary>
        /// Interner Index, angelegt in RegisterSchaden
        /// </summary>
        protected Int m_index;

        /// <summary>
        /// für doppelte Namen/s. ComputeId, so das Risiko das ODM enthält
        /// </summary>
        protected int m_IndexOfCommon;

        // für interne Dispensers

        public override Int DispenserIndex => this.m_index;

        /// <summary>
        /// Wenn die Parameter RisikoEinzel unterstützen, wird das RisikoEinzeln hier gebildet.
        /// </summary>
        internal RisikoEinzelnOhneVersicherung(ISchadensverteilung schaden, int IndexOfCommon)
		{
			this.m_schaden = schaden;
            this.m_index = Int.Invalid;
            this.m_IndexOfCommon = IndexOfCommon;
		}
		/// <summary>
		/// Registriert das interne ODM in der Dispensergruppe
		/// </summary>
		public override void RegisterSchaden(DestinyComposer RNP, int MaxYears)
		{
            // valid stays true only when no year filter exists or every year passes it.
            bool valid = true;
            bool[] validforyear = new bool[MaxYears];
            if (this.Common.ValidForYear != null)
            {
                for (int year = 0; year < MaxYears; year++)
                {
                    validforyear[year] = this.Common.ValidForYear(year);
                    valid = valid && validforyear[year];
                }
            }
            // A positive m_IndexOfCommon prefixes the label to keep duplicate ids apart, e.g.
            // index 2 and id "R7" give "_2_aorisiko_R7"; index 0 gives "_aorisiko_R7".
            string label = (this.m_IndexOfCommon > 0 ? "_" + this.m_IndexOfCommon.ToString() : string.Empty) + "_aorisiko_" +
                (this.Common.PublicID ?? throw new System.InvalidOperationException());
            
            if (valid)
            {
                // Valid in every year: one allocator drawn anew each period.
                m_index = RNP.RegisterA(this.Verteilung(), Destiny.Drawing.PerPeriod, label);
            }
            else
            {
                // Otherwise one allocator per year, a constant zero in years where the risk is not
                // valid, so the loss is 0 there. This needs MaxYears of at least 1, as
                // validforyear[0] is read.
                m_index = RNP.RegisterA(validforyear[0] ? this.Verteilung() : new GenericAllocator(Constant.Zero), 
                    new Destiny.Drawing(Destiny.DrawingType.Unique, 0), label);
                var disp = RNP.GetDispenser(m_index);
                for (int year = 1; year < MaxYears; year++)
                {
                    disp.AddAllocator(validforyear[year] ? this.Verteilung() : new GenericAllocator(Constant.Zero), 
                        AllocationType.A, 
                        new Destiny.Drawing(Destiny.DrawingType.Unique, year));
                }
            }
            RNP.Groups.AddDispenserLabel(m_index, label, this.Common.Label ?? label, "Risikokatalog", false);
            this.DestinyNames = new string[] { label };
            // If impacts were prepared before registration, they still hold Int.Invalid and are
            // pointed at the new index here.
            if (this.m_impacts != null)
			{
				this.m_impacts[0].Randomindex = this.m_index;
			}
		}
        /// <summary>
        /// für den Risikokatalog erst einmal nicht verwendet!
        /// </summary>
        public override long RecommendedSample(out double possibility, out int loops)
		{
			possibility = 0.0;
			loops = 0;
			return 0L;
		}

		// für den Risikodebug
		public override void Dump(IndentedTextWriter writer)
		{
			writer.WriteLine("Einzelschaden ohne Versicherung: Zufallszahl: #{0}", this.m_index);
		}

        protected override void DoPrepareImpact()
        {
            this.m_impacts = new PrepareRiskImpact[] {
                new PrepareRiskImpact(this, this.m_index, this.Wirkung(this.m_schaden))
            };
        }
        /// <summary>
        /// Gibt an, ob das Risiko mehrfache Schäden liefert.
        /// </summary>
        public override bool MultipleSchaeden => this.m_schaden.Allocator.AllocationType.HasFlag(AllocationType.P);
        

        /// <summary>
        /// Für spätere Erweiterung zum maximieren, aber noch nicht unterstützt.
        /// </summary>
        public override bool SimultaneSchaeden => false;

        public override int ImpactCount => 1;
        public override bool IsEmpty => false;

        protected virtual IAllocator Verteilung() => this.m_schaden.Allocator;
    }

    /// <summary>
    /// Allocator for dependent losses: only one value is stored per draw.
    /// </summary>
    public class AbhaengigeSchaeden : Evdavik.Destiny.IAllocator, ISampleBufferProvider
    {
        public AbhaengigeSchaeden(IDistribution[] schaeden)
        {
            this.schaeden = schaeden ?? throw new System.ArgumentNullException("schaeden");
            if (this.schaeden.Length == 0)
            {
                throw new System.InvalidOperationException("Empty Array for schaeden is not supported");
            }
        }
        #region IAllocator Members

        protected readonly IDistribution[] schaeden;

        private void Draw(IDispensation rp)
        {
            // Walks from the last distribution to the first and keeps the first non-zero draw, so
            // later entries take precedence; e.g. draws of 0, 5 and 3 from first to last give 3.
            // Distributions before the first non-zero one are not drawn.
            for (int inx = schaeden.Length - 1; inx >= 0; inx--)
            {
                double v = schaeden[inx].Draw();
                if (v != 0.0)
                {
                    rp[this.m_index] = v;
                    return;
                }
            }
            // 0.0 when every distribution drew zero.
            rp[this.m_index] = 0.0;
        }
        private void DrawLocked(IDispensation rp)
        {
            for (int inx = schaeden.Length - 1; inx >= 0; inx--)
            {
                double v = schaeden[inx].DrawLocked();
                if (v != 0.0)
                {
                    rp[this.m_index] = v;
                    return;
                }
            }
            rp[this.m_index] = 0.0;
        }
        /// <summary>
        /// Holt den AllocationType  A
        /// </summary>
        public AllocationType AllocationType => AllocationType.A;

        /// <summary>
        /// zur Zeit nur A verwendet
        /// </summary>
        public AllocationSkill GetAllocationSkill(AllocationType type, IDispensation disp)
        {
            // With the Common flag the locked draw is used; types without A throw.
            if ((type & AllocationType.A) != AllocationType.None)
                return new AllocationSkill(AllocationType.A, (type & AllocationType.Common) == AllocationType.Common ? this.DrawLocked : new AllocationFunction(this.Draw));
            else throw new NotImplementedException();
        }
        #endregion

        #region IAllocator-Ids
        private Int m_index = Int.Invalid;
        public Int Index { get => this.m_index; set => this.m_index = value; }
        #endregion

        #region ISampleBufferProvider Members
        protected System.Collections.Generic.List<ISampler> m_sample = new System.Collections.Generic.List<ISampler>();
        public ISampler CreateBuffer(Evdavik.Sim.ICompetence rp)
        {
            // The list is created in the field initializer; this guards against a subclass setting
            // it to null.
            if (this.m_sample == null)
            {
                this.m_sample = new System.Collections.Generic.List<ISampler>();
            }
            else
            {
                foreach (var x in this.m_sample)
                {
                    // One sampler per thread: an existing buffer for the caller's thread is
                    // reused.
                    if (x.Competence.Thread == rp.Thread)
                    {
                        return x;
                    }
                }
            }
            SimpleSampler buffer = new SimpleSampler(new Evdavik.Sim.Competence() { Thread = rp.Thread });
            this.m_sample.Add(buffer);
            return buffer;
        }
        public SamplerStyle StyleOfSampler => SamplerStyle.Adder;
        #endregion
    }
}
