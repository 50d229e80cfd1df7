/*
 * Adds the simulation pieces that build a consolidated group alternative from the subsidiary
 * alternatives. AddAffiliateComponent puts an AddAffiliateEffect on the last alternative. At run
 * time that effect fills the last alternative's period with the multiplier-weighted sum of the
 * earlier, non-aborted alternatives. The sum goes through IAddFactorizedFrom, whose methods
 * AddFromCodeSection writes into the generated period class as source text. HoldingAbortComponent
 * attaches the document's abort condition either to the last alternative or to all the others,
 * depending on HoldingFrame.Konzern.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Sim;
using Evdavik.Aggr;
using Evdavik.Properties;
using Evdavik.Documents;
using Evdavik;
using Evdavik.Algebra;
using Evdavik.TimeSeries;
using Evdavik.Compiler;
using Evdavik.Services;

namespace norlebex.Holding
{
    public class HoldingAbortComponent : SimComponent
    {
        public override void CreateComponent(SimSetup setup)
        {
        }

        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            ACParam param = setup.Context.Get<IDocument>(Evdavik.Aggr.Ctx.Document).ACParam();
            // create abortcode
            if (param == null || param.IsAbortEmpty) return;
            // With Konzern set, only the last alternative, the sum, gets the abort effect;
            // otherwise every subsidiary alternative gets it and the sum does not.
            if (HoldingFrame.Konzern)
            {
                if (ini.Alternative == setup.MaxAlternatives - 1)
                {
                    ini.AddResult(new EffectAbort(param.AbortCondition));
                }
            }
            else
            {
                if (ini.Alternative < setup.MaxAlternatives - 1)
                {
                    ini.AddResult(new EffectAbort(param.AbortCondition));
                }
            }
        }
    }

    public class AddAffiliateComponent : SimComponent
    {
        readonly double[] multiplier;
        public AddAffiliateComponent(double[] multiplier)
        {
            this.multiplier = multiplier;
        }

        public override void CreateComponent(SimSetup setup)
        {
        }

        public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
        {
            if (ini.Alternative == setup.MaxAlternatives - 1)
            {
                // Sources are alternatives 0 to Alternative-1. With MaxAlternatives 4 the sources
                // are 0, 1 and 2, so multiplier must have three entries, or the effect's
                // constructor throws.
                AddAffiliateEffect eff = new AddAffiliateEffect(ini.Alternative, Enumerable.Range(0, ini.Alternative).ToArray(), multiplier);
                eff.Rank = 701;
                ini.AddEffect(eff);
            }
        }
    }

    public class AddAffiliateEffect : Effect, IAction
    {
        private readonly int TargetAlternative;
        private readonly int[] SourceAlternatives;
        readonly double[] multipliers;
        public AddAffiliateEffect(int targetalternative, int[] sourcealternatives, double[] multipliers)
        {
            TargetAlternative = targetalternative;
            SourceAlternatives = sourcealternatives;
            this.multipliers = multipliers;
            // Each source alternative needs exactly one multiplier at the same position.
            if (sourcealternatives.Length != multipliers.Length)
                throw new InvalidOperationException();
        }

        void IAction.Action(ActionParameter param)
        {
            // The period being computed must implement IAddFactorizedFrom, which the generated
            // class gets from AddFromCodeSection.
            var tempsum = param.simperiod as IAddFactorizedFrom;
            var period = param.Period;
            // insum stays true until the first contributing source. That source overwrites the
            // target via InitialSum, and later sources add to it.
            var insum = true;
            for (var p = 0; p < SourceAlternatives.Length; p++)
            {
                var this_alt = param.TLoop[SourceAlternatives[p]];
                if (this_alt.Abort.StageOfPeriod(period) == StageID.aborted) continue;
                // Example: with multipliers 1, 0.5 and 0 and alternative 0 aborted, only
                // alternative 1 remains, so the target becomes 0.5 times its period.
                if (multipliers[p] == 0.0) continue;
                if (insum)
                {
                    if (multipliers[p] != 1.0)
                        tempsum.InitialSum(this_alt.simperiods[period], multipliers[p]);
                    else
                        tempsum.InitialSum(this_alt.simperiods[period]);
                    insum = false;
                }
                else
                {
                    if (multipliers[p] != 1.0)
                        tempsum.Add(this_alt.simperiods[period], multipliers[p]);
                    else
                        tempsum.Add(this_alt.simperiods[period]);
                }
            }
            // If every source was aborted or weighted zero, the target period is zeroed instead of
            // keeping its old values.
            if (insum)
                tempsum.ClearSum();
        }

        ICompetence IAction.Competence
        {
            // The action is bound to the target alternative only.
            get { return new Competence { Alternative = TargetAlternative }; }
        }

        void IAction.Initialize(ActionParameter param)
        {
        }

        public override IAction CreateStagedAction(ActionCreateParam param)
        {
            // The effect returns itself as its own action.
            return this;
        }

        IReadonlyTemplate m_template;
        public override void Initialize(Initializer ini)
        {
            base.Initialize(ini);
            // The template is kept only during the name-calculation pass; Claim reads it, so that
            // pass must come first.
            if (ini.action == IniAction.CalculateName)
            {
                this.m_template = ini.SimTemplate;
            }
        }

        public override void Claim(EffectedPositions ep)
        {
            foreach (var item in m_template.GetTemplates())
            {
                if (item.DataType != typeof(double) || !item.Writeable) continue;
                // Declares a write on every writeable double in the template.
                ep.Add(item.Name, op.write, ushort.MaxValue);
            }
        }
    }

    public class AddFromCodeSection : CodeSection
    {
        IReadonlyTemplate t;

        public AddFromCodeSection()
        {
            base.Name = "AddFrom";
        }

        public override void RegisterEnvironment(CodingParameter cp)
        {
            // Makes the generated class implement IAddFactorizedFrom and keeps its template for
            // the synonym lookups in ItemName and the writers below. This must run before
            // CreateNestedCode.
            cp.CurrentClass.AddInterface<IAddFactorizedFrom>(true);
            t = cp.CurrentClass.template;
        }

        public override void CreateNestedCode(string ParentSection, IEnumerable<ICodeGenerator> generator, CodingParameter cp)
        {
            // Code is emitted only inside the member section of the generated class.
            if (ParentSection != "Member")
                return;
            List<PropertyValueTemplate> list = new List<PropertyValueTemplate>();

            foreach (var item in generator)
            {
                if (!(item is PropertyValueTemplate))
                    continue;
                var templatechild = item as PropertyValueTemplate;
                if (templatechild.DataType != typeof(double))
                    continue;
                // Summable values are doubles that are not steady constants, not ignored and not
                // marked NoSum.
                if (!AccessorAttributes.SteadyConstant(templatechild) && !AccessorAttributes.Ignore(templatechild) && !templatechild.GetAttribute<bool>(AccessorAttributes.NoSumAttribute))
                    list.Add(templatechild);
            }
            // Emits five explicit interface methods: plain Add, ClearSum, plain InitialSum, and
            // Add and InitialSum with a _factor argument. The operator string decides whether the
            // generated lines add or assign.
            CreateMethod("Add", list, cp, cp.CurrentClass.baseclass.IsSubclassOf(typeof(PropertyProvider)), "+=", false);
            CreateClearMethod(list, cp);
            CreateMethod("InitialSum", list, cp, cp.CurrentClass.baseclass.IsSubclassOf(typeof(PropertyProvider)), "=", false);
            CreateMethod("Add", list, cp, cp.CurrentClass.baseclass.IsSubclassOf(typeof(PropertyProvider)), "+= _factor*", true);
            CreateMethod("InitialSum", list, cp, cp.CurrentClass.baseclass.IsSubclassOf(typeof(PropertyProvider)), "= _factor*", true);
        }
        protected void CreateAddFrom2a(IEnumerable<PropertyValueTemplate> list, CodingParameter cp, string operations)
        {
            cp.writer.Indent += 1;
            string line, locked_line;
            if (!string.IsNullOrEmpty(operations))
            {
                // The source is cast to the generated class's own type to reach its fields.
                cp.writer.WriteLine("{0} src = ({0})source;", cp.CurrentClass.classname);
                // The doubled braces survive the first Format. For "+= _factor*" and value X the
                // emitted line is this.X+= _factor*src.X;.
                line = string.Format("this.{{0}}{0}src.{{0}};", operations);
                locked_line = string.Format("this.Locked_{{0}}{0}src.{{0}}{{1}};", operations);
            }
            else
            {
                line = "this.{0} = 0.0;";
                locked_line = "this.Locked_{0}; = 0.0";
            }
            foreach (var item in list)
            {
                if (item.Writeable)
                    cp.writer.WriteLine(line, ItemName(item));
                else if (cp.GroupLock != null) // the Locked_ fields exist only with a group lock
                    cp.writer.WriteLine(locked_line, AccessorAttributes.Synonym(item, t).Name, cp.cga.CodeCalling.Convention(AccessorAttributes.Synonym(item, t)));
            }
            cp.writer.Indent -= 1;
        }

        protected string ItemName(PropertyValueTemplate pvt)
        {
            var str = AccessorAttributes.Synonym(pvt, t).Name;
            // Non-writeable values are addressed through their Locked_ field.
            if (!pvt.Writeable)
                return "Locked_" + str;
            return str;
        }

        protected void CreateMethod(string method, IEnumerable<PropertyValueTemplate> list, CodingParameter cp, bool CouldBeProvider, string operation, bool factorized)
        {
            cp.writer.WriteLine(string.Format("void {0}.{1}(PropertyProvider source{2})",
                factorized ? CodingParameter.TypeName<IAddFactorizedFrom>() : CodingParameter.TypeName<IAddFrom>(),
                method, factorized ? ", double _factor" : string.Empty));
            cp.writer.WriteLine("{");
            cp.writer.Indent += 1;
            // Only a class deriving from PropertyProvider gets the per-value body. Otherwise, and
            // for a source of another type, the generated method throws InvalidOperationException.
            if (CouldBeProvider == true)
            {
                cp.writer.WriteLine(string.Format("if (source is {0})", cp.CurrentClass.classname));
                cp.writer.WriteLine("{");
                CreateAddFrom2a(list, cp, operation);
                cp.writer.WriteLine("}");
                cp.writer.WriteLine("else");
                cp.writer.WriteLine("{");
            }
            cp.writer.WriteLine("throw new InvalidOperationException();");
            if (CouldBeProvider == true)
                cp.writer.WriteLine("}");
            cp.writer.Indent -= 1;
            cp.writer.WriteLine("}");
        }

        protected void CreateClearMethod(IEnumerable<PropertyValueTemplate> list, CodingParameter cp)
        {
            cp.writer.WriteLine(string.Format("void {0}.ClearSum()", typeof(IAddFrom).FullName));
            cp.writer.WriteLine("{");
            cp.writer.Indent += 1;
            cp.writer.Indent += 1;
            // Zeroes the same values the add methods touch, including non-writeable ones only when
            // a group lock exists.
            foreach (var item in list.Where(x => x.Writeable || cp.GroupLock != null))
            {
                cp.writer.WriteLine("this.{0} = 0.0;", ItemName(item));
            }
            cp.writer.Indent -= 1;
            cp.writer.Indent -= 1;
            cp.writer.WriteLine("}");
        }
    }
}
