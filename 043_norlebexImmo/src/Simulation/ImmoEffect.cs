/*
 * Connects the property simulation to the staged engine. It registers the bankrupt stage and the
 * places it writes, keeps one lazily built Simulator and one ImmoAction per thread, and returns
 * that same action for both the regular and the bankrupt stage. The simulator start date is
 * captured from the first original period of alternative 0 during LastAlternative initialization,
 * so simulators must be created after that step.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik;
using Evdavik.Models;
using Evdavik.Sim;
using Evdavik.Compiler;
using Evdavik.Properties;

namespace norlebex.Immo.Simulation
{
   public class ImmoEffect : Effect
   {
      private Dictionary<int, ImmoAction> m_actions;
      private Dictionary<int, Simulator> m_sim;

      private ImmoDoc m_doc;
      private Risikofaktor.IThreadedFaktoreninventar m_fi;
      /// <summary>
      /// Start date passed to every Simulator, read when a thread's simulator is first built.
      /// </summary>
      private DateTime m_starttime ;

      public ImmoEffect(ImmoDoc doc, Risikofaktor.IThreadedFaktoreninventar fi)
      {
         m_actions = new Dictionary<int, ImmoAction>();
         m_sim = new Dictionary<int, Simulator>();
         m_doc = doc;
         m_fi = fi;
      }

      public override void Initialize(Initializer ini)
      {
         base.Initialize(ini);

         ini.StageManager.Register(StageID.bankrupt);

         if (ini.action == IniAction.SystemPlaces)
         {
            ini.CodeGenerators.Add(new YearAlternativeThreadSpecificData<double>("Verkaufswert"));
            ini.CodeGenerators.Add(new YearAlternativeThreadSpecificData<int>("SoldFlag"));
         }
         if (ini.action == IniAction.LastAlternative)
         {
            if (ini.alt == 0)
            {
               m_starttime = ((teldarel.data.Jahresabschluss)ini.Alternative.orgperiods[0]).startdate;
            }
         }
      }

      /// <summary>
      /// Builds and initializes a thread's simulator on first use from that thread's risk factor
      /// inventory; later calls return the cached instance.
      /// </summary>
      private Simulator Simulator(int thread)
      {
         if (!m_sim.ContainsKey(thread))
         {
            Simulator sim = new Simulator(m_doc, m_fi[thread], m_starttime);
            sim.Initialize();
            m_sim[thread] = sim;
         }
         return m_sim[thread];
      }

      public override IAction CreateStagedAction(ActionCreateParam param)
      {
         // This check itself builds the thread's simulator; with no buildings at all, All is true,
         // so no action is returned either.
         if (this.Simulator(param.thread).Buildings.All(x => !x.Units.Any()))
         {
            // fastpath dies vollständig, wenn es keine Units gibt.
            return null;
         }

         if ((param.stage == StageID.regular) || (param.stage == StageID.bankrupt))
         {
            if (!m_actions.ContainsKey(param.thread))
            {
               // The same ImmoAction serves both stages, so its simulator state carries over from
               // the regular stage into the bankrupt one.
               m_actions[param.thread] = new ImmoAction(new Competence { thread = param.thread }, this.Simulator(param.thread), StageID.bankrupt);
            }
            return m_actions[param.thread];
         }
         return null;
      }
      public override void Claim(EffectedPositions ep)
      {
         base.Claim(ep);
         ep.Add("gesamtflaeche", op.Writeable, ushort.MaxValue);
         ep.Add("vermieteteflaeche", op.Writeable, ushort.MaxValue);
         ep.Add("Kaltmiete", op.Writeable, ushort.MaxValue);
         ep.Add("RealNK", op.Writeable, ushort.MaxValue);
         ep.Add("PauschalNK", op.Writeable, ushort.MaxValue);
         ep.Add("MoeglicherUmsatz", op.Writeable, ushort.MaxValue);
         ep.Add("BewirtschaftungskostenOut", op.Writeable, ushort.MaxValue);
         ep.Add("Verkehrswert", op.Writeable, ushort.MaxValue);
         ep.Add("Verkaufswert", op.Writeable, ushort.MaxValue);
         ep.Add("Beleihungswert", op.Writeable, ushort.MaxValue);
         ep.Add("BilanzwertGebaeude", op.Writeable, ushort.MaxValue);
         ep.Add("BilanzwertErwerbsnebenkosten", op.Writeable, ushort.MaxValue);
         ep.Add("afaImmo", op.Writeable, ushort.MaxValue);
         ep.Add("Bodenrichtwert", op.Writeable, ushort.MaxValue);
         ep.Add("BilanzwertGrundstueck", op.Writeable, ushort.MaxValue);
         ep.Add("BilanzwertVerkauftGebaeude", op.Writeable, ushort.MaxValue);
         ep.Add("BilanzwertVerkauftGrundstueck", op.Writeable, ushort.MaxValue);
         ep.Add("BilanzwertVerkauftErwerbsnebenkosten", op.Writeable, ushort.MaxValue);
         ep.Add("Verkaufsnebenkosten", op.Writeable, ushort.MaxValue);
         ep.Add("Verkaufserloes", op.Writeable, ushort.MaxValue);
         ep.Add("Notverkehrswert", op.Writeable, ushort.MaxValue);
         ep.Add("verbindlichkeitenLuLBau", op.Writeable, ushort.MaxValue);
         ep.Add("geleisteteAnzahlungenSA", op.Writeable, ushort.MaxValue);
         // aoaufwendungen is claimed for adding, matching the IAdd cast in ImmoAction.Initialize;
         // every other place is claimed writeable.
         ep.Add("aoaufwendungen", op.SafeAdd, ushort.MaxValue);
         ep.Add("SoldFlag", op.Writeable, ushort.MaxValue);
      }
   }
}
