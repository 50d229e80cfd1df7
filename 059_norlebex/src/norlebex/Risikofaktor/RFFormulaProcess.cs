/*
 * Computes a risk factor's target value Z each period by evaluating the factor's own formula
 * parameter. A Translator is built from every defined factor's member variables plus unqualified
 * default names, and Executable compiles the formula with it, then rebinds the unqualified names
 * to this factor's own members. Random initialization runs in two steps: first it sets up Z's
 * register, then a finish callback resolves each dependency of the formula to an external
 * register. PrivateAllocation builds a FormulaLocalParam that binds variable indices and runs the
 * compiled code on each draw. CreateFormula turns the same compiled formula into C# source for a
 * FormulaCoder.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik;
using Evdavik.Algebra;
using Evdavik.Algebra.Formatter;
using Evdavik.Algebra.Variables;
using Evdavik.Aggr;
using Evdavik.Compiler;
using Evdavik.Destiny;
using Evdavik.Services;
using Evdavik.TimeSeries;

namespace norlebex.Risikofaktor
{
    public class RFFormulaProcess : RFZProcess
    {
        public const string TargetVariable = "Z";
        public const string SourceVariable = "R";
        /// <summary>
        /// Shared by every instance, since the target and source names are constants.
        /// </summary>
        static TargetInterface m_intf = new TargetInterface(TargetVariable, SourceVariable);
        private static readonly IVariable[] _period = new IVariable[] { new RFPeriod() };
        /// <summary>
        /// These names are added to every factor's member variables and also added unqualified by
        /// SpecialVariables, so that a formula can name them without a factor id.
        /// </summary>
        public static readonly string[] DefaultVariables = { "X", TargetVariable, SourceVariable, "Y", "epsilon" };

        public override TargetInterface Interface
        {
            get { return m_intf; }
        }
        public RFFormulaProcess()
        {
            ID = "FormulaProcess";
        }
        public override void Initialize()
        {
            // Z is registered as a non-public, global parameter whose label shows Z at t as a
            // function of R at t.
            RFParameter param = new RFParameter { name = TargetVariable, labelhtml = Sequences.Index(TargetVariable, "t") + "= f(" + Sequences.Index(SourceVariable, "t") + ")", paramtype = ParamType.NonPublic, periodicity = ParamPeriodicity.Global };
            Parameters.Add(param);
            // The formula text is stored per value and read back through the Formula parameter by
            // Executable, InitializeRandom and CreateFormula.
            param = new RFParameter { name = "Formula", labelhtml = "Formula", paramtype = ParamType.Formula, periodicity = ParamPeriodicity.Value };
            Parameters.Add(param);
        }
        public override IEnumerable<Dependency> DependsFrom(RFProcessArg arg)
        {
            // An empty formula gives Dependency.Empty, and so does a null result from
            // Dependencies().
            return Executable(arg, internalVariables())?.Dependencies() ?? Dependency.Empty;
        }
        private static Executable Executable(RFProcessArg arg, IEnumerable<RFVariable> vars)
        {
            // remember: every instancied process has a separated parameter class
            string formula = (string)arg.param["Formula", ParamType.Formula];
            if (string.IsNullOrEmpty(formula))
                return null;
            // The Translator is built from the same vars list that the rebinding loop below
            // searches, so replacement operators point at instances already in that list.
            Executable exe = Translator(vars).InvariantToExecutable(formula.ToString());
            // Compile errors are raised with the factor id and formula text, so a bad formula
            // fails at dependency, allocation or code-generation time.
            if (exe.HasErrors()) throw new InvalidOperationException(string.Join(",", exe.GetErrors()) + " in " + arg.rfid + " formula=" + formula);

            for (int k = 0; k < exe.Operators.Count; k++)
            {
                // Operators are replaced in place by index, so the returned Executable already
                // refers to this factor's own member variables.
                if (exe.Operators[k] is VariableExOperator veo)
                {
                    var v = veo.Variable;
                    // A variable with a null RFID has no factor id, which is how the default names
                    // added by SpecialVariables are detected here.
                    if (v is RFVariable rfv && rfv.RFID == null)
                    {
                        // only for internal variables (eigenrf) we need to change the id of that variable
                        exe.Operators[k] = veo.ReAssign(vars.Where(x => x.VariableName == arg.rfid + rfv.VariableName).First());
                    }
                }

            }
            // The lookup key is the factor id followed by the variable's name, and First throws if
            // no member variable matches it.
            return exe;
        }
        // the specific variables of the risikofaktor

        private IEnumerable<RFVariable> internalVariables()
        {
            // ToList materializes the variables once, so PrivateAllocation can pass the same
            // instances to Executable and FormulaLocalParam; an index set in the constructor then
            // reaches the operators of the compiled formula.
            return TSSetup.Definitions.All.SelectMany(MemberVariables).ToList();
        }

        public override ProcessLocalParam PrivateAllocation(RFProcessArg arg, IDispensation disp)
        {
            var vars= internalVariables();
            // Executable may return null for an empty formula; FormulaLocalParam then has no
            // result operator, and every draw writes NaN.
            return new FormulaLocalParam(arg, Executable(arg, vars), vars);
        }
        
        public class FormulaLocalParam : ProcessLocalParam
        {
            protected internal readonly Executable m_exe;
            /// <summary>
            /// Slot in the dispensation that receives the computed Z value on each draw.
            /// </summary>
            private readonly Int<Dispenser> x;
            protected readonly ResultExOperator m_result;
            protected readonly string m_name;
            /// <summary>
            /// The stack and its RFVariableArg are reused for every draw; DrawSample puts the
            /// current dispensation into the arg before each run.
            /// </summary>
            private readonly OpStack m_stack = new OpStack() { custom = new RFVariableArg() };

            public FormulaLocalParam(RFProcessArg arg, Executable exe, IEnumerable<RFVariable> vars)
            {
                m_name = arg.rfid;
                m_exe = exe;


                // Throws if Z was never registered in RandomIndex, so InitializeRandom must have
                // run for this factor.
                this.x = arg.RandomIndex[TargetVariable];
                var _vars = vars.ToDictionary(x => x.VariableName);
                foreach (var key in arg.RandomIndex.Keys)
                {
                    // Default names are stored per factor, so "Z" for factor "RF1" is looked up as
                    // "RF1@Z"; any other key, such as a full "X2@0" dependency, is matched against
                    // the variable names directly.
                    if (DefaultVariables.Contains(key, StringComparer.OrdinalIgnoreCase))
                    {
                        if (_vars.TryGetValue(m_name + "@" + key, out RFVariable rfv))
                            rfv.Index = arg.RandomIndex[key];
                    }
                    else if (_vars.TryGetValue(key, out RFVariable rfv))
                    {
                        rfv.Index = arg.RandomIndex[key];
                    }
                }

                // The translated executable has already been checked in Executable, so this check
                // matters only for an executable passed in some other way.
                if (m_exe != null && m_exe.HasErrors()) throw new InvalidOperationException(string.Join(",", m_exe.GetErrors()));
                // The last operator is expected to hold the result; if it is not a
                // ResultExOperator, m_result stays null and DrawSample writes NaN.
                m_result = m_exe?.Operators?.LastOrDefault() as ResultExOperator;
            }

            public bool HasErrors => (m_exe?.HasErrors() ?? false);

            public override void DrawSample(IDispensation disp)
            {
                if (m_result != null)
                {
                    try
                    {
                        ((RFVariableArg)m_stack.custom).disp=disp; 
                        // The stack is emptied first, because a run that threw may have left
                        // values on it.
                        m_stack.ShrinkTo(0);
                        m_exe.RunFast(m_stack);
                    }
                    catch (Exception e)
                    {
                        // A failed evaluation is reported and gives NaN for this draw instead of
                        // stopping the simulation.
                        Central.Instance.ErrorHandler().ReportError(e); 
                        disp[x] = double.NaN;
                        return;
                    }
                    disp[x] = (double)m_result.Result;
                    return;
                }
                disp[x] = double.NaN;
            }
        }
        /// <summary>
        /// Adds the period variable and an unqualified entry, with null id and label, for each
        /// default name, so a formula may write "Z" as well as a qualified member name.
        /// </summary>
        public static IEnumerable<IVariable> SpecialVariables(IEnumerable<IVariable> variables)=>variables.Concat(_period).Concat(DefaultVariables.Select(x=>new RFVariable((string)null,(string)null,x)).ToArray());


        private static IEnumerable<RFVariable> MemberVariables(ITSDef def)
        {
            // Each factor contributes one variable for itself and one for each default name, so it
            // adds six entries in all.
            yield return new RFVariable(def);
            foreach (var x in DefaultVariables)
                yield return new RFVariable(def, x);
        }
        private static IEnumerable<RFVariable> MemberVariables(RFVarLabels def)
        {
            yield return new RFVariable(def.id,def.label);
            foreach (var x in DefaultVariables)
                yield return new RFVariable(def.id, def.label, x);
        }
        /// <summary>
        /// All three overloads build the same kind of translator; they differ only in where the
        /// variables come from and how the display vocabulary labels them.
        /// </summary>
        public static Translator<double> Translator(IEnumerable<ITSDef> faktoren)
        {
            var _vars = SpecialVariables(faktoren.SelectMany(MemberVariables)).ToList();


            var translator = new Translator<double>()
            {
                Vars = _vars,
                Voc = new TranslatorVoc(_vars.CreateVocabulary(true, _vars.Select(x=>(x as RFVariable)?.RFVarLabel ?? x.VariableName)), _vars.CreateVocabulary()),
            };
            return translator;
        }
        public static Translator<double> Translator(IEnumerable<RFVariable> variables)
        {
            var _vars = SpecialVariables(variables).ToList();


            var translator = new Translator<double>()
            {
                Vars = _vars,
                Voc = new TranslatorVoc(_vars.CreateVocabulary(true, _vars.Select(x => (x as RFVariable)?.RFVarLabel ?? x.VariableName)), _vars.CreateVocabulary()),
            };
            return translator;
        }
        public static Translator<double> Translator(IEnumerable<RFVarLabels> variables)
        {
            // ToDictionary throws on a duplicate id; a factor whose label is null is shown by its
            // variable name.
            var dict = variables.ToDictionary(x => x.id);
            var _vars = SpecialVariables(variables.SelectMany(MemberVariables)).ToList();


            var translator = new Translator<double>()
            {
                Vars = _vars,
                Voc = new TranslatorVoc(_vars.CreateVocabulary(true, _vars.Select(x => dict.TryGetValue(x.VariableName, out RFVarLabels name) ? name.label ?? x.VariableName : x.VariableName)), _vars.CreateVocabulary()), // a factor without a label by its ID (as RFVariable.RFLabel)
            };
            return translator;
        }

        public override void InitializeRandom(RFProcessArg arg, IRandomInitializer ri)
        {
            // The formula is read before branching because only the branch for an already-valid Z
            // needs it.
            string formula = (string)arg.param["Formula", ParamType.Formula];

            // initialize the param variables 	(definition of the risikofaktor)
            if (ri.Find(TargetVariable).IsValid)
            {
                // because of a L-oop of finding external variables within the single risikofaktoren (RF3 needs X2 which needs X3 which needs X2)
                // we do it in two steps 
                // in step one we force the Z-register (negperiode=0, because it doesn't need any extern variables)
                if (!string.IsNullOrEmpty(formula))
                {
                    // Z already has a register here, so its existing index is used again instead
                    // of registering a new one.
                    ri.AddRegister(arg.RandomIndex[TargetVariable], new ProcessSample(arg, this, Evdavik.Destiny.AllocationType.PerPeriod), Destiny.Drawing.PerPeriod);

                    // in step two, we build up the depending bluntry (registering all other variables)
                    ri.CallBackWhenFinished(() => InitializeRandom2(arg, ri));
                }
            }
            else
            {
                // Negating each StartPeriod and taking the maximum gives the largest look-back;
                // with StartPeriods 0 and -3 this is 3. Max throws on an empty list, but
                // Initialize adds two parameters.
                ri.RegisterNegPeriod(Parameters.Max(x => (-x.StartPeriod)));

                arg.RandomIndex[TargetVariable] = ri.Register(TargetVariable, new ProcessSample(arg, this, Evdavik.Destiny.AllocationType.PerPeriod), Destiny.Drawing.PerPeriod);
                ri.CallBackWhenFinished(() => InitializeRandom2(arg, ri));
            }

            // negperiode can be found by other Processes during runtime with
            // ri.negperiode
            // its important that it has to be smaller than period. otherwise exception anyway
            ri.RegisterNegPeriod(-1);

        }
        private void InitializeRandom2(RFProcessArg arg, IRandomInitializer ri)
        {
            // find variable names from formula
            var deps = DependsFrom(arg);
            if (deps != null)
            {
                foreach (var dep in deps)
                {
                    var t = dep.Item.IndexOf("@");
                    // Items that begin with "@" are skipped; others are split at the first "@".
                    if (t != 0)
                    {
                        // it can be "X@0" (in3d) or "invoke[VAR@0]"
                        string x = t < 0 ? "X" : dep.Item.Substring(t + 1);
                        // "RF3@Z" becomes name "RF3" and register "Z", while "RF3" alone becomes
                        // name "RF3" and register "X". The full item stays the RandomIndex key,
                        // which FormulaLocalParam later matches.
                        string name = t < 0 ? dep.Item : dep.Item.Substring(0, t);

                        // internal variables, which work like buffers, are found later by routines like Min(), Max, avg
                        // others can be found here (X, Z...)
                        arg.RandomIndex[dep.Item] = ri.FindExtern(name, x);
                    }
                }
            }
            ri.RegisterNegPeriod(-1);
        }
        public override void DrawSampleX(RFProcessArg arg, IDispensation sample)
        {
            sample[arg.RandomIndex[TargetVariable]] = 111;
        }
        public override void CreateFormula(FormulaCoder fc)
        {
            var id = fc.RFArg.rfid;
            // For an id of the form "_ab_c" this finds the second underscore (pos 3), which gives
            // the prefix "_ab_" used for external variables below.
            int pos = id[0] == '_' ? id.IndexOf('_', 1): -1;

            var exe = Executable(fc.RFArg, internalVariables());
            // Executable returns null only for an empty formula, so this exception is raised for
            // missing formula text; translation errors already throw inside Executable.
            if (exe == null) throw new InvalidOperationException($"Ungültige Formel in Risikofaktor {id}=\"{fc.RFArg.param["Formula", ParamType.Formula]}\"");

            foreach(var e in exe.Operators.OfType<VariableExOperator>())
            {
                var v = e.Variable as RFVariable;
                if (v != null)
                {
                    if (v.RFID == null)
                    {
                        // For id "RF1" the format becomes "RF1_{1}", because the doubled braces
                        // keep {1} as a placeholder in the result.
                        v.CodeFormatString = $"{id}_{{1}}";
                    }
                    else
                    {
                        v.CodeFormatString = "{0}_{1}";
                        if (pos >= 0)
                        {
                            // With pos 3 for "_ab_c", an external variable is written as
                            // "_ab_{0}_X".
                            v.CodeFormatString = id.Substring(0, pos + 1) + "{0}_X";
                        }
                    }
                }
            }
            
            // Commas are turned into semicolons and "System.Math." qualifiers are removed from the
            // generated text before it is handed on as an equation.
            string ssx = exe.ToCSharpString(new CodeGeneratorArguments(new MetaLanguageFormatter(null))).Replace(",", ";").Replace("System.Math.", string.Empty);
            foreach(var e in exe.Operators.OfType<VariableExOperator>())
            {
                var v = e.Variable as RFVariable;
                if (v != null)
                {
                    // The format strings are cleared once the text is built, so later formatting
                    // of the same variable objects goes back to the default.
                    v.CodeFormatString=null;
                }
            }

            // If the coder already has an "_X" variable for this factor, the equation is stored
            // under "#X"; otherwise it is stored under "@Z".
            if (fc.Variables.ContainsKey(fc.RFArg.rfid + "_X"))
            {
                fc.Equation("#X", ssx);
            }
            else
            {
                fc.Equation("@Z", ssx);
            }
        }
    }
    /// <summary>
    /// Pairs a factor id with an optional display label for the Translator overload that builds its
    /// vocabulary from labels.
    /// </summary>
    public class RFVarLabels
    {
        public string id { get; }
        public string label { get; }
        public RFVarLabels(string id, string label)
        {
            this.id = id;
            this.label = label;
        }
    }
}
