/*
 * Adds an optional financial market crisis risk to the simulation. The extension auto-creates the
 * Finanzmarktrisiko entry in the document, and FMRNode edits it in a form. If the entry exists and
 * UseInSimulation is set, FMRComponent creates an FMREffect. The effect registers a
 * quantile-defined random distribution and creates actions that add each period's draw to the
 * RisikoFinanzmarktkrise value.
 */
using System;
using System.CodeDom.Compiler;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Basics;
using Evdavik.DropZone;
using Evdavik.Elements.Chart;
using Evdavik.Inventory;
using Evdavik.Properties;
using Evdavik.Sim;
//using Evdavik.SimBody;
using Evdavik.Nodes;
using Evdavik.Controls;
using Evdavik.Infrastructure.Attributes;
//using Evdavik.Forms;
using System.Drawing.Drawing2D;
using Evdavik.Destiny;
using System.Linq;
using Evdavik.Algebra;
using Evdavik.Framework;

namespace norlebex.Assets
{
    [Node("Finanzmarktrisiko", "Finanzmarktrisiko")]
    public class FMRNode : FormNode
    {
        private QuantilDefinedRisk m_form;

        public override Control control()
        {
            // The form is created on first request and reused afterwards.
            return m_form ?? (m_form = new QuantilDefinedRisk());
        }
        public override void ToForm()
        {
            base.ToForm();
            ((QuantilDefinedRisk)control()).FMR = m_document["NORLEBEX.FMRisiko"] as Finanzmarktrisiko;
        }

    }

    /// <summary>
    /// Quantile definition of the financial market crisis risk, stored in the document under
    /// "NORLEBEX.FMRisiko".
    /// </summary>
    public class Finanzmarktrisiko
    {
        public Evdavik.DropZone.Quantil[] Quantile;
        public bool UseInSimulation;
        public double Niveau;
    }

    [Extension("Finanzmarktrisiko", "Finanzmarktrisiko")]
    class FMRExtension : Extension
    {
        public FMRExtension()
        {
            m_DisplayName = "Finanzmarktrisiko";
            // AutoCreate lets the document create the NORLEBEX.FMRisiko entry.
            AddSpecification(new MemberSpecification("NORLEBEX.FMRisiko", typeof(Finanzmarktrisiko), "Finanzmarktrisiko") { AutoCreate = true });
        }
    }

    public class FMRAction : IAction
    {
        private IPropertyAccessor<double> m_RFM;
        private readonly Int<Dispenser> m_RandomIndex;
        private readonly Competence m_Competence;

        public FMRAction(Int<Dispenser> RandomIndex, Competence competence)
        {
            m_RandomIndex = RandomIndex;
            m_Competence = competence;
        }

        public ICompetence Competence
        {
            get { return m_Competence; }
        }

        public void Action(ActionParameter param)
        {
            RandomParameter parameter = (RandomParameter)param;
            // Adds the draw for this effect's random index to the current period's crisis risk
            // value. Initialize must have run first to resolve m_RFM.
            param.simperiod[m_RFM] += parameter.CurrentPoll[m_RandomIndex];
        }

        public void Initialize(ActionParameter param)
        {
            // Resolves the accessor by name from the simulation template.
            m_RFM = param.SimTemplate.AccessorOf<double>("RisikoFinanzmarktkrise");
        }
    }

    public class FMREffect : Effect
    {
        Evdavik.Int<Evdavik.Destiny.Dispenser> m_RandomIndex;
        Evdavik.DropZone.Quantil[] quantile;
        public FMREffect(Quantil[] quantile)
        {
            this.quantile = quantile;
        }

        public override void Initialize(Initializer ini)
        {
            // Registers the distribution only in the collect phase. Each quantile becomes a
            // confidence point of level and value, and one draw is made per period. The returned
            // index tells actions which draw to read.
            if (ini.action == IniAction.collect)
                m_RandomIndex = ini.destiny.RegisterA(
                    new SchadensverteilungQuantilDefined(quantile.Select(x => new Confidence(x.niveau, x.value)).ToArray()),
                    Evdavik.Destiny.Destiny.Drawing.PerPeriod, "Finanzmarktrisiko");
        }

        public override IAction CreateStagedAction(ActionCreateParam param)
        {
            // Actions exist only for the regular stage. Each one gets a competence tied to the
            // requesting thread.
            return param.stage == StageID.regular ? new FMRAction(m_RandomIndex, new Competence { thread = param.thread }) : null;
        }

        public override void Dump(IndentedTextWriter writer)
        {
            writer.WriteLine("Quantil Definiertes Risiko");
            writer.Indent++;
            foreach (var c in quantile)
                writer.WriteLine("{0:0.##%}: {1}", c.niveau, c.value);
            writer.Indent--;
        }


        public override void Claim(EffectedPositions ep)
        {
            base.Claim(ep);
            // Declares that this effect adds to RisikoFinanzmarktkrise.
            ep.Add("RisikoFinanzmarktkrise", op.ADD, ushort.MaxValue);
        }
    }

    public class FMRComponent : SimComponent
    {
        protected int m_years;
        protected FMREffect m_effect;

        public FMRComponent()
        {
        }

        public override void CreateComponent(SimSetup setup)
        {
            var FMR = (setup.Context.Get<IDocument>(Ctx.Document) as IReadonlyDoc).Get<Finanzmarktrisiko>("NORLEBEX.FMRisiko");
            // Reset on every setup, so a previous run's effect is not reused when the risk is
            // missing or switched off.
            m_effect = null;
            if (FMR != null && FMR.UseInSimulation)
                m_effect = new FMREffect(FMR.Quantile); 
        }

        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            if (m_effect != null)
                ini.AddEffect(m_effect);
         }

    }

}
