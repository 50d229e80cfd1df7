/*
 * Models a book of loans, bonds and liability loans as a simulation effect that books each year's
 * debt and interest. Create stores the credits and has each one register the balance-sheet
 * positions it books to, giving every position name a dense integer index. For each thread,
 * CreateStagedAction builds a per-year snapshot of every credit (TXKreditFix, or TXKredit when
 * variable-rate phases exist) and hands them to an ActionKredit, together with one per-thread
 * VBAnteile that holds the position totals. Claim declares every registered position with op.add,
 * so Create must run before Claim and before the first staged action.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using norlebex.Divers;
using norlebex.Risikofaktor;
using Evdavik.Numerics;
using Evdavik.Properties;
using Evdavik.Sim;
using Evdavik.TimeSeries;
using Evdavik;

namespace norlebex.KreditSpiegel
{
    public class EffectKredite:Evdavik.Sim.Effect
    {
        /// <summary>
        /// Maps a position name to its index, compared case-insensitively, so "Anleihen" and
        /// "anleihen" share one slot; indices run densely from 0 in order of first registration.
        /// </summary>
        protected System.Collections.Generic.Dictionary<string, int> list;
        /// <summary>
        /// Risk-factor inventory indexed by simulation thread; each thread reads its own rates and
        /// exchange rates through it.
        /// </summary>
        protected IThreadedFaktoreninventar m_faktoren;

        protected const int m_LangfristigAbRestlaufzeitInMonaten = 12;

        /// <summary>
        /// Base for one credit whose per-year data sit in parallel arrays indexed by simulation
        /// period; subclasses decide which registered position each year's debt goes to.
        /// </summary>
        [DebuggerDisplay("XKredit {Name}")]
        public abstract class XKredit
        {
            public string Name { get { return m_name; } }

            protected readonly double[] m_fixzinsaufwand;
            protected readonly double[] m_geplanteTilgung;
            protected readonly string m_name;
            protected readonly EffectKredite.VarZinsPhase[] m_phasen;
            protected readonly double[] m_restschuld;
            protected readonly double[] m_tilgung;
            protected readonly string m_currency;

            public abstract void InitializeAnteile(EffectKredite vb);

            public abstract TXKreditFix ToTKredit(Evdavik.TimeSeries.IFaktoreninventar rf, Evdavik.Sim.Competence competence);

            /// <summary>
            /// The arrays from the initializer are kept by reference, not copied, so later changes
            /// to them show up here.
            /// </summary>
            public XKredit(string name, string currency, KreditDoc.KreditInitializer ini)
            {
                m_restschuld = ini.restschuld;
                m_tilgung = ini.tilgung;
                m_geplanteTilgung = ini.geplanteTilgung;
                m_name = name;
                m_fixzinsaufwand = ini.zinsaufwand;
                m_phasen = ini.phasen;
                m_currency = currency;
            }

            /// <summary>
            /// Resolves every variable-rate phase for one period into a VZP bound to that thread's
            /// risk factors; callers reach this only when at least one phase exists.
            /// </summary>
            protected VZP[] CreateVZP(IFaktoreninventar rf, int year)
            {
                // With no phases, TXKredit would have no variable part, so an empty array is
                // rejected here.
                if (m_phasen.Length==0)
                {
                    throw new ArgumentException();
                }

                VZP[] ret = new VZP[m_phasen.Length];
                for (int i = 0; i < m_phasen.Length; i++)
                {
                    ret[i] = m_phasen[i].ToVZP(rf, year);
                }
                return ret;
            }

            public virtual void Dump(IndentedTextWriter writer)
            {
                writer.WriteLine("Währungskurs: {0}", m_currency.ToString());
                writer.WriteLine("(bei festen Währungskursen wurden alle Angaben bereits auf EUR umgerechnet)");

                writer.WriteLine("Restschuld am Jahresende in Kreditwährung {0}", DumpObject.ArrayToString(m_restschuld, "{0}", "; "));
                writer.WriteLine("Tilgung in Kreditwährung: {0}", DumpObject.ArrayToString(m_tilgung, "{0}", "; "));
                writer.WriteLine("geplante Tilgung in Euro: {0}", DumpObject.ArrayToString(m_geplanteTilgung, "{0}", "; "));
                writer.WriteLine("Festzinsen in Kreditwaehrung: {0}", DumpObject.ArrayToString(m_fixzinsaufwand, "{0}", "; "));
                if (m_phasen.Length == 0)
                {
                    writer.WriteLine("keine stochastischen Zinsen");
                    return;
                }
                writer.WriteLine("stochastische Zinsen");
                writer.Indent++;
                foreach (VarZinsPhase vz in m_phasen)
                {
                    vz.Dump(writer);
                }
                writer.Indent--;
            }
        }

        /// <summary>
        /// One variable-rate phase: a rate definition plus a per-year base amount, with the rate
        /// anchored at the credit's start year.
        /// </summary>
        public class VarZinsPhase
        {
            protected readonly double[] m_bemessungsgrundlage;
            protected readonly string m_name;
            protected readonly ZinsDefinition m_zins;
            protected readonly int KreditStartYear;

            public VarZinsPhase(string name, double[] bemessungsgrundlage, ZinsDefinition zins, int KreditStartYear)
            {
                m_name = name;
                m_zins = zins;
                m_bemessungsgrundlage = bemessungsgrundlage;
                this.KreditStartYear = KreditStartYear;
            }

            public virtual void Dump(IndentedTextWriter writer)
            {
                writer.WriteLine("{2}; Zins: {0} Bemessungsgrundlage (Restschuld auf 1 Jahr umgerechnet): {1}", m_zins.ToString(), DumpObject.ArrayToString(m_bemessungsgrundlage, "{0}", "; "), m_name);
            }

            /// <summary>
            /// Takes the base for the requested year but builds the rate factor from
            /// KreditStartYear, so the rate curve is the same for all years of the phase and only
            /// the base changes.
            /// </summary>
            public VZP ToVZP(IFaktoreninventar rf, int year)
            {
                return new VZP(this.name, year, m_bemessungsgrundlage[year], KZinsHelper.KreditZins(m_zins, rf, KreditStartYear));
            }

            public string name { get { return m_name; } }
        }

        /// <summary>
        /// One phase fixed to a single year, pairing that year's base with a rate risk factor.
        /// </summary>
        public class VZP
        {
            protected readonly double m_bemessungsgrundlage;
            protected readonly string m_name;
            protected readonly int m_year;
            protected readonly IRisikofaktor m_zins;

            public VZP(string name, int year, double bemessungsgrundlage, IRisikofaktor zins)
            {
                m_name = name;
                m_year = year;
                m_zins = zins;
                m_bemessungsgrundlage = bemessungsgrundlage;
            }

            /// <summary>
            /// Reads the rate for m_year and scales the base by it, e.g. rate 0.03 on a base of
            /// 1,000,000 gives 30,000 in credit currency.
            /// </summary>
            public double Zinsaufwand()
            {
                return m_zins[m_year] * m_bemessungsgrundlage;
            }
        }

        /// <summary>
        /// Bond: every year's residual debt is booked to the single position registered from
        /// relation.anleihen.
        /// </summary>
        public class Anleihe : EffectKredite.XKredit
        {
            protected int langfristigeanleihen;
            private KreditRelation m_relation;

            public Anleihe(string name, string currency, KreditDoc.KreditInitializer ini)
                : base(name, currency, ini)
            {
                m_relation = ini.relation;
            }

            public override void Dump(IndentedTextWriter writer)
            {
                base.Dump(writer);
                writer.WriteLine("gebucht wird auf Position langfristigeAnleihen");
            }

            /// <summary>
            /// Must run before ToTKredit, since the stored index is otherwise 0.
            /// </summary>
            public override void InitializeAnteile(EffectKredite vb)
            {
                this.langfristigeanleihen = vb.Register(m_relation.anleihen);
            }

            public override TXKreditFix ToTKredit(IFaktoreninventar rf, Competence competence)
            {
                // The period is valid while it is below the longest of the four per-year arrays.
                int maxlen = Math.Max(m_tilgung.Length, Math.Max(m_restschuld.Length, Math.Max(m_geplanteTilgung.Length, m_fixzinsaufwand.Length)));
                // Past the data the credit yields null, so the list built in CreateStagedAction
                // can hold null entries.
                if (competence.Period >= maxlen) return null;

                // Without phases only fixed interest applies, so the cheaper TXKreditFix is used;
                // otherwise TXKredit adds the variable interest.
                if (m_phasen == null || m_phasen.Length == 0)
                {
                    return new TXKreditFix(m_name,
                      competence,
                      m_tilgung[competence.Period],
                      m_geplanteTilgung[competence.Period],
                      m_restschuld[competence.Period],
                      m_fixzinsaufwand[competence.Period],
                      NonEuro.CreateKurs(m_currency, rf),
                      this.langfristigeanleihen);
                }

                return new TXKredit(m_name,
                  competence,
                  m_tilgung[competence.Period],
                  m_geplanteTilgung[competence.Period],
                  m_restschuld[competence.Period],
                  m_fixzinsaufwand[competence.Period],
                  NonEuro.CreateKurs(m_currency, rf),
                  CreateVZP(rf, competence.Period),
                  this.langfristigeanleihen);
            }
        }

        /// <summary>
        /// Loan that switches each year between a short-term and a long-term position according to
        /// m_kurzfristig.
        /// </summary>
        public class Kredit : EffectKredite.XKredit
        {
            protected int anteilkurzfristig;
            protected int anteillangfristig;
            protected readonly bool[] m_kurzfristig;
            private KreditRelation m_relation;

            public Kredit(string name, string currency, KreditDoc.KreditInitializer ini)
                : base(name, currency, ini)
            {
                m_kurzfristig = ini.kurzfristig;
                m_relation = ini.relation;
                // The per-year flag array is required because ToTKredit reads it for every period.
                if (m_kurzfristig == null) throw new ArgumentNullException();
            }

            public override void Dump(IndentedTextWriter writer)
            {
                base.Dump(writer);
                writer.Write("Kurzfristig (nach Jahren): ");
                for (int i = 0; i < m_kurzfristig.Length; i++)
                {
                    writer.Write(m_kurzfristig[i].ToString() + "; ");
                }
                writer.WriteLine();
            }

            /// <summary>
            /// Long-term is registered before short-term, so on an empty register they get indices
            /// 0 and 1; if both names match ignoring case they share one index.
            /// </summary>
            public override void InitializeAnteile(EffectKredite vb)
            {
                this.anteillangfristig = vb.Register(m_relation.langfristig);
                this.anteilkurzfristig = vb.Register(m_relation.kurzfristig);
            }

            public override TXKreditFix ToTKredit(IFaktoreninventar rf, Competence competence)
            {
                int maxlen = Math.Max(m_tilgung.Length, Math.Max(m_restschuld.Length, Math.Max(m_geplanteTilgung.Length, m_fixzinsaufwand.Length)));
                if (competence.Period >= maxlen) return null;

                // The target position is chosen per period: a true flag in m_kurzfristig picks the
                // short-term index, false the long-term one.
                if (m_phasen == null || m_phasen.Length == 0)
                {
                    return new TXKreditFix(m_name,
                      competence,
                      m_tilgung[competence.Period],
                      m_geplanteTilgung[competence.Period],
                      m_restschuld[competence.Period],
                      m_fixzinsaufwand[competence.Period],
                      NonEuro.CreateKurs(m_currency, rf),
                      m_kurzfristig[competence.Period] ? anteilkurzfristig : anteillangfristig);
                }

                return new TXKredit(m_name,
                  competence,
                  m_tilgung[competence.Period],
                  m_geplanteTilgung[competence.Period],
                  m_restschuld[competence.Period],
                  m_fixzinsaufwand[competence.Period],
                  NonEuro.CreateKurs(m_currency, rf),
                  CreateVZP(rf, competence.Period),
                  m_kurzfristig[competence.Period] ? anteilkurzfristig : anteillangfristig);
            }
        }

        /// <summary>
        /// Liability loan booked to the one position named by relation.haftungskredit, with the
        /// base Dump output only.
        /// </summary>
        public class HaftungsKredit : EffectKredite.XKredit
        {
            protected int haftungskredit;
            private KreditRelation m_relation;

            public HaftungsKredit(string name, string currency, KreditDoc.KreditInitializer ini)
                : base(name, currency, ini)
            {
                m_relation = ini.relation;
            }

            public override void InitializeAnteile(EffectKredite vb)
            {
                this.haftungskredit = vb.Register(m_relation.haftungskredit);
            }

            public override TXKreditFix ToTKredit(IFaktoreninventar rf, Competence competence)
            {
                int maxlen = Math.Max(m_tilgung.Length, Math.Max(m_restschuld.Length, Math.Max(m_geplanteTilgung.Length, m_fixzinsaufwand.Length)));
                if (competence.Period >= maxlen) return null;

                if (m_phasen == null || m_phasen.Length == 0)
                {
                    return new TXKreditFix(m_name,
                      competence,
                      m_tilgung[competence.Period],
                      m_geplanteTilgung[competence.Period],
                      m_restschuld[competence.Period],
                      m_fixzinsaufwand[competence.Period],
                      NonEuro.CreateKurs(m_currency, rf),
                      this.haftungskredit);
                }

                return new TXKredit(m_name,
                  competence,
                  m_tilgung[competence.Period],
                  m_geplanteTilgung[competence.Period],
                  m_restschuld[competence.Period],
                  m_fixzinsaufwand[competence.Period],
                  NonEuro.CreateKurs(m_currency, rf),
                  CreateVZP(rf, competence.Period),
                  this.haftungskredit);
            }
        }

        /// <summary>
        /// Immutable snapshot of one credit for one period, holding amounts in credit currency and
        /// converting them to EUR for the period year on request.
        /// </summary>
        [DebuggerDisplay("TXKredit {m_name} Year: {m_year} Restschuld {m_restschuld}")]
        public class TXKreditFix
        {
            protected readonly Competence m_competence;
            protected readonly IKurs m_currency;
            protected readonly double m_fixzinsaufwand;
            protected readonly double m_geplanteTilgung;
            protected readonly string m_name;
            protected readonly double m_restschuld;
            protected readonly int m_targetIndex;
            protected readonly double m_tilgung;
            protected readonly int m_year;

            public TXKreditFix(string name, Competence competence, double tilgung,
                double geplanteTilgung, double restschuld, double fixzinsaufwand, IKurs currency, int targetIndex)
            {
                m_competence = competence;
                m_year = competence.Period;
                m_tilgung = tilgung;
                m_geplanteTilgung = geplanteTilgung;
                m_restschuld = restschuld;
                m_fixzinsaufwand = fixzinsaufwand;
                m_currency = currency;
                m_name = name;
                m_targetIndex = targetIndex;
            }

            /// <summary>
            /// The planned repayment is already in euro, so only the actual repayment is converted,
            /// e.g. 120 USD converted to 100 EUR against 80 planned gives 20.
            /// </summary>
            public double MehrtilgungEUR()
            {
                return TilgungEUR() - m_geplanteTilgung;
            }

            /// <summary>
            /// Adds this credit's EUR residual debt into its position slot, so credits sharing a
            /// position add up there.
            /// </summary>
            public void RestschuldEURAnteile(ActionKredit.VBAnteile vb)
            {
                vb[m_targetIndex] += RestschuldEUR();
            }

            public double TilgungEUR()
            {
                return m_currency.ConvertToEUR(m_tilgung, m_year);
            }

            public double RestschuldEUR()
            {
                return m_currency.ConvertToEUR(m_restschuld, m_year);
            }

            public virtual double ZinsaufwandEUR()
            {
                return m_currency.ConvertToEUR(m_fixzinsaufwand, m_year);
            }
            public Competence Competence { get { return m_competence; } }
            public string Name { get { return m_name; } }
        }

        /// <summary>
        /// Snapshot that also carries the variable-rate phases for its period.
        /// </summary>
        public class TXKredit : TXKreditFix
        {
            protected readonly VZP[] m_phasen;

            public TXKredit(string name, Competence competence, double tilgung,
                double geplanteTilgung, double restschuld, double fixzinsaufwand,
                IKurs currency, VZP[] phasen, int targetIndex)
                : base(name, competence, tilgung, geplanteTilgung, restschuld, fixzinsaufwand, currency, targetIndex)
            {
                // Null or empty phases are refused, since the fixed-only case belongs to
                // TXKreditFix.
                if (phasen == null) throw new ArgumentNullException();
                if (phasen.Length == 0) throw new ArgumentException();
                m_phasen = phasen;
            }

            /// <summary>
            /// Sums fixed and variable interest in credit currency, then converts once, e.g. 10,000
            /// fixed plus phases of 30,000 and 5,000 gives 45,000 before conversion.
            /// </summary>
            public override double ZinsaufwandEUR()
            {
                double tmp = m_fixzinsaufwand;
                for (int i = 0; i < m_phasen.Length; i++)
                {
                    tmp += m_phasen[i].Zinsaufwand();
                }
                return m_currency.ConvertToEUR(tmp, m_year);
            }
        }

        /// <summary>
        /// Credits set by Create; read by CreateStagedAction, Dump and nothing else here.
        /// </summary>
        public EffectKredite.XKredit[] m_kredite { get; protected set; }

        public EffectKredite(norlebex.Risikofaktor.IThreadedFaktoreninventar faktoren)
        {
            m_faktoren = faktoren;
            Name = "Kreditspiegel";
            // Case-insensitive so positions differing only in letter case map to one index.
            list = new System.Collections.Generic.Dictionary<string, int>(System.StringComparer.InvariantCultureIgnoreCase);
        }

        /// <summary>
        /// Replaces any earlier credit set; registration runs in array order, which fixes the index
        /// each position gets.
        /// </summary>
        public void Create(EffectKredite.XKredit[] kredite)
        {
            m_kredite = kredite;

            // A fresh register makes indices start at 0 again for the new credit set.
            list = new System.Collections.Generic.Dictionary<string, int>(System.StringComparer.InvariantCultureIgnoreCase);
            foreach (var kredit in kredite)
            {
                kredit.InitializeAnteile(this);
            }
        }

        /// <summary>
        /// Position totals per thread, created lazily on the first regular-stage call for that
        /// thread.
        /// </summary>
        Dictionary<int, ActionKredit.VBAnteile> m_verbindlichkeiten = null;

        /// <summary>
        /// Only the regular stage produces an action; every other stage gets null.
        /// </summary>
        public override Evdavik.Sim.IAction CreateStagedAction(Evdavik.Sim.ActionCreateParam param)
        {
            if (param.stage == Evdavik.Sim.StageID.regular)
            {
                if (m_verbindlichkeiten == null)
                {
                    m_verbindlichkeiten = new Dictionary<int, ActionKredit.VBAnteile>();
                }
                // Built once per thread and reused on later calls, so it holds the positions
                // registered at that first call.
                if (!m_verbindlichkeiten.ContainsKey(param.thread))
                {
                    var names = list.Values.ToArray();
                    var values = list.Keys.ToArray();
                    // Sorts the name array by registered index, so entry i carries the name whose
                    // Register result is i, e.g. {"b"→1,"a"→0} becomes ["a","b"].
                    Array.Sort(names, values);
                    m_verbindlichkeiten[param.thread] = new ActionKredit.VBAnteile(values, new Competence() { Thread = param.thread });
                }

                List<TXKreditFix> tmp = new List<TXKreditFix>();
                foreach (var kred in m_kredite)
                {
                    // Each credit resolves its exchange rate and variable rates from this thread's
                    // risk factors for the current period.
                    tmp.Add(kred.ToTKredit(m_faktoren[param.thread], param.CreateCompetence()));
                }

                return CreateAction(m_verbindlichkeiten[param.thread], param.CreateCompetence(), tmp.ToArray());
            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Virtual so a derived effect can supply a different action over the same totals and
        /// snapshots.
        /// </summary>
        public virtual IAction CreateAction(ActionKredit.VBAnteile vb, Competence competence, TXKreditFix[] kredite)
        {
            return new ActionKredit(vb, competence, kredite);
        }

        /// <summary>
        /// The liability flag picks HaftungsKredit; all other entries become Kredit, and this
        /// method never creates an Anleihe.
        /// </summary>
        public virtual XKredit CreateKredit(BaseKredit bk, KreditDoc.KreditInitializer ini)
        {
            if (bk.Haftungskredit)
            {
                return new HaftungsKredit(bk.bezeichnung, bk.waehrung, ini);
            }
            return new Kredit(bk.bezeichnung, bk.waehrung, ini);
        }

        public override void Dump(IndentedTextWriter writer)
        {
            writer.WriteLine("Restschulden pro Kredit");
            foreach (XKredit x in m_kredite)
            {
                writer.WriteLine("** {0} **", x.Name);
                writer.Indent++;
                x.Dump(writer);
                writer.Indent--;
            }
        }

        /// <summary>
        /// Returns the existing index or appends the next one, e.g. registering "x", "y", "X"
        /// yields 0, 1, 0.
        /// </summary>
        public int Register(string position)
        {
            if (!this.list.ContainsKey(position))
            {
                this.list.Add(position, this.list.Count);
            }
            return this.list[position];
        }

        /// <summary>
        /// Returns the per-thread totals built by CreateStagedAction for that thread.
        /// </summary>
        public object Verbindlichkeiten(int thread)
        {
            return m_verbindlichkeiten[thread];
        }

        /// <summary>
        /// Interest on non-dispo debt is overwritten, while each registered position is added to,
        /// since several credits may feed one position.
        /// </summary>
        public override void Claim(Evdavik.Properties.EffectedPositions ep)
        {
            base.Claim(ep);

            ep.Add("zinsaufwendungenNonDispo", Evdavik.Properties.op.set);
            foreach (string name in list.Keys)
            {
                ep.Add(name, Evdavik.Properties.op.add);
            }
        }

        public int LangfristigAbRestlaufzeitInMonaten { get { return m_LangfristigAbRestlaufzeitInMonaten; } }

        public IThreadedFaktoreninventar Risikofaktoren { get { return m_faktoren; } }
    }
}
