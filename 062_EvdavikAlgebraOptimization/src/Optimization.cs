/*
 * Runs a constant and synonym optimization over a class's property template and then optionally
 * compiles the result. The ConstantAnalysis constructor builds a TemplateAnalysis2 from the
 * class's source template and marks external use from every authority's executives. It then runs
 * the optimization functions in three phases, derives group locks, swaps the class template for
 * the analysis's temporary template, and hands compilation to a CodeCurator. The FormulaItem
 * subclasses are nodes linked through BaseFor and DependsFrom. ExecutableItem rewrites its own
 * operator list in place, locating references to other items through IdentifyCall and splicing in
 * their operators or constant values.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Evdavik.Algebra.Formatter;
using static Evdavik.Central;
using Evdavik.Compiler;
using Evdavik.Properties;
using static Evdavik.Compiler.AccessorAttributes;

namespace Evdavik.Algebra.Optimization
{

	public class AuthorityRelation
		{
		public string name;//relation name
		}
		public class BoardOfAuthorites
		{
		public readonly List<AuthorityRelation> relations;
		public IEnumerable<IAuthority> root;

		public BoardOfAuthorites()
			{
			relations =new List<AuthorityRelation>();
			}
		}
	/// <summary>
	/// Holds the generated classes and the factory used to build a CodeEnvironment; subclasses
	/// decide through Compile whether ConstantAnalysis compiles at all.
	/// </summary>
	public abstract class CodeCurator
		{
		public delegate CodeEnvironment CreateEnvDelegate(string classnamespace, IEnumerable<GeneratedClass> classes);

		public readonly List<GeneratedClass> classes;

		public string defaultnamespace;

		public CreateEnvDelegate CreateEnv;

		public CompilerFlags flags;

		public Authorities Authorities { get; set; }

		public OptFunctions OptFunctions { get; set; }

		protected CodeCurator()
			{
			classes=new List<GeneratedClass>();
			}

		public abstract bool Compile { get; }

		/// <summary>
		/// Base options always carry Assert and Compact; CompileTemplate only ORs extra flags onto
		/// these, so removing them takes an override of this method.
		/// </summary>
		public virtual CompilerOptions SimulationCompilerOptions()
			{
			var compilerOptions =new CompilerOptions();
			compilerOptions.flags|=CompilerFlags.Assert;
			compilerOptions.flags|=CompilerFlags.Compact;
			return compilerOptions;
			}

		/// <summary>
		/// Returns null when no class has exactly this name (string == is an ordinal,
		/// case-sensitive comparison).
		/// </summary>
		public GeneratedClass GetClass(string classname)
			{
			return classes.FirstOrDefault(x => x.classname==classname);
			}

		/// <summary>
		/// Only the first entry of classes may be compiled; any other instance throws, and an empty
		/// list makes First() throw as well.
		/// </summary>
		public PropertyTemplate CompileTemplate(GeneratedClass ce, CompilerFlags flags)
			{
			if(ce!=classes.First())
				throw new InvalidOperationException();
			// CreateEnv must be assigned before this call, since invoking a null delegate throws
			// NullReferenceException.
			CodeEnvironment codeenv =CreateEnv(defaultnamespace, classes);
			// Null templates and templates flagged by AccessorAttributes.Ignore get no generator.
			foreach(var x in ce.template.GetTemplates())
				{
				if(x !=null&&!AccessorAttributes.Ignore(x))
					ce.AddGenerator(x);
				}
			var compilerOptions =SimulationCompilerOptions();
			compilerOptions.flags|=flags;
			return PrepareCompiledTemplate.SingleTemplate(codeenv, compilerOptions);
			}
		}
		/// <summary>
		/// Parameter is the parameter source passed to TemplateAnalysis2 and used by
		/// InlineParamaterToRelation to resolve parameter names.
		/// </summary>
		public class Authorities
		{
		public IEnumerable<IAuthority> authorities;

		public PropertyProvider Vorjahr;
		public PropertyProvider Parameter;
		}


	public sealed class ConstantAnalysis
		{
		/// <summary>
		/// One table shared by every instance and filled once by the static constructor; names
		/// removed by the constructor's holding branch stay removed for every later analysis.
		/// </summary>
		public static readonly OptFunctions OptFunctions = new OptFunctions();
		static ConstantAnalysis()
			{
			// Several operator names share one handler: the four additive forms all use
			// OptimizeMath.Add, and multiplication and division both use OptimizeMath.Mul.
			OptFunctions.Add(new SemiOptFunction { name = "DoubleAdd", Optimize = OptimizeMath.Add });
			OptFunctions.Add(new SemiOptFunction { name = "DoubleSub", Optimize = OptimizeMath.Add });
			OptFunctions.Add(new SemiOptFunction { name = "Minus", Optimize = OptimizeMath.Add });
			OptFunctions.Add(new SemiOptFunction { name = "Plus", Optimize = OptimizeMath.Add });

			OptFunctions.Add(new SemiOptFunction { name = "DoubleMul", Optimize = OptimizeMath.Mul });
			OptFunctions.Add(new SemiOptFunction { name = "DoubleDiv", Optimize = OptimizeMath.Mul });
			OptFunctions.Add(new SemiOptFunction { name = "DoubleIf", Optimize = OptimizeMath.If });

			OptFunctions.Add(new SemiOptFunction { name = "Diff", Optimize = OptimizeMath.Diff });
			OptFunctions.Add(new SemiOptFunction { name = "Prev", Optimize = OptimizeMath.Prev });

			// Initialiserungsschritt
			OptFunctions.Add(new OptFunction { name = "Vorjahr.InitializeVorjahr", Optimize = Vorjahr.InitializeVorjahr },order.Initial );
			// Only entries given a name here can be removed by name; the holding branch removes
			// three of them.
			OptFunctions.Add(new OptFunction { Optimize = OptimizeSynonyms2.CheckVolatile }, order.Initial);
			OptFunctions.Add(new OptFunction { Optimize = OptimizeSynonyms2.CheckVorjahr }, order.Initial);
			OptFunctions.Add(new OptFunction { Optimize = OptimizeSynonyms2.CheckInitialConstant }, order.Initial);
			OptFunctions.Add(new OptFunction { Optimize = OptimizeSynonyms2.CheckUnnecessarySubTerms }, order.Initial);
			OptFunctions.Add(new OptFunction { Optimize = OptimizeSynonyms2.FindUnusedMembers }, order.Initial);

			// Iterative Schritte
			OptFunctions.Add(new OptFunction { name = "OptimizeSynonyms2.InlineConst", Optimize = OptimizeSynonyms2.InlineConst }, order.Iterative);
			OptFunctions.Add(new OptFunction { name = "OptimizeMath.FindSemiConst", Optimize = OptimizeMath.FindSemiConst }, order.Iterative);
			OptFunctions.Add(new OptFunction { Optimize = OptimizeSynonyms2.FindSynonyms }, order.Iterative);
			OptFunctions.Add(new OptFunction { Optimize = OptimizeSynonyms2.InlineUniqueUse },order.Iterative);
			OptFunctions.Add(new OptFunction { Optimize = OptimizeSynonyms2.InlineShort },order.Iterative);
			// CheckUnnecessarySubTerms and FindUnusedMembers are registered in both the initial
			// and the iterative phase, so they run again after every iterative pass.
			OptFunctions.Add(new OptFunction { Optimize = OptimizeSynonyms2.CheckUnnecessarySubTerms }, order.Iterative);
			OptFunctions.Add(new OptFunction { Optimize = OptimizeSynonyms2.FindUnusedMembers }, order.Iterative);
			OptFunctions.Add(new OptFunction { Optimize = OptimizeSynonyms2.InlineSelfReferringPredecessor }, order.Iterative);

			// Schlussschritt
			OptFunctions.Add(new OptFunction { Optimize = OptimizeSynonyms2.InlineVersionTest }, order.Final);
			// Final-phase functions run exactly once, after the iterative loop has stopped.
			OptFunctions.Add(new OptFunction { Optimize = OptimizeSynonyms2.InlineParamaterToRelation }, order.Final);
			}
		/// <summary>
		/// Main Claculation of the Template
		/// </summary>
		public ConstantAnalysis( IObserver observer, GeneratedClass ce, IEnumerable<ICodeGenerator> codegenerators,bool bAccessAll, OptFunctions of,CodeCurator curator, bool holding, Action BeforeCompile)
			{
			// In holding mode the predecessor initialization, constant inlining and semi-constant
			// detection are dropped from the shared table before anything runs.
			if(holding)
				{
				OptFunctions.Remove(@"Vorjahr.InitializeVorjahr");
				OptFunctions.Remove(@"OptimizeSynonyms2.InlineConst");
				OptFunctions.Remove(@"OptimizeMath.FindSemiConst");
				}
			// The source template must be a PropertyTemplate, otherwise the cast throws;
			// Initialize has to run before external use is set on the analysis.
			var ta2 =new TemplateAnalysis2((PropertyTemplate)ce.template.SourceTemplate, curator.Authorities.Parameter,new ItemFactory());
			ta2.Initialize();
			// Every executive of every authority is claimed, and the resulting effects decide
			// which properties count as used from outside.
			var effected = observer.CreateEffectedPositions();
			foreach(var x in curator.Authorities.authorities)
				{
				foreach(IExecutive exe in x.Executives())
					effected.Claim(exe);
				}
			ta2.SetExternalUse(effected.Effects);
			if(bAccessAll)
				{
				foreach(var x in ta2.Used)
					{
					x.ExternalUse|=Properties.op.Scrutation;
					}
				}
			foreach(var x in ta2.Used)
				{
				// Enum.HasFlag with a combined mask is true only when both IgnoreVorjahr and
				// Definition are set; the direct dependencies of such properties then become
				// scrutinized definitions, one level deep with no recursion.
				if(x.ExternalUse.HasFlag(Properties.op.IgnoreVorjahr|Properties.op.Definition))
					{
					foreach(var y in x.Item.DependsFrom)
						{
						y.ExternalUse|=Properties.op.Scrutation|Properties.op.Definition;
						}
					}
				}
			// Without an OptFunctions table no optimization phase runs and the template goes on to
			// compilation unoptimized.
			if(of!=null)
				CheckIntense(of, curator.Authorities, ta2);
			// Locks are derived after optimization, so they reflect the reduced set of properties.
			var groupLock = CreateAdvGroupLock(curator.Authorities, ta2);

			// Formula templates among the generators are compiled against the class template's
			// parameters before the analysis prepares its own compilation.
			CompileParam cp = (ce.template as PropertyTemplate).CreateCompileParam();
			foreach(var x in codegenerators)
				{
				if(x is Variables.PropertyFormulaTemplate r)
					r.Compile(cp);
				}
			ta2.PrepareCompilation();
			// Each unused property that still has a template becomes a comment generator; Concat
			// is lazy, so this sequence is evaluated only when AddGenerator enumerates it.
			codegenerators=codegenerators.Concat(ta2.Unused.Where(x => x.Item.templ!=null).Select(x => new GenerateComment(x.Item.templ)));
			// The class now points at the analysis's temporary template, which is what
			// CompileTemplate later enumerates for generators.
			ce.template=ta2.temporary;
			ce.AddGenerator(codegenerators);

			groupLock.InitializeCode(ce, false);
			// The callback runs after lock code is in place and before compilation starts.
			BeforeCompile?.Invoke();
			// CreateTemplate returns null when the curator does not compile, leaving m_optimized
			// null; Constants then throws.
			ta2.m_optimized=(PropertyTemplate)CreateTemplate(observer,ce, curator);
			m_optimized=ta2.m_optimized;
			observer.Analysis=ta2;
			}

		GroupLockParam CreateAdvGroupLock(Authorities auth, TemplateAnalysis2 ta)
			{
			var groupLock =new GroupLockParam();
			var lockOptimizer =new OptimizeLocks3(ta);
			lockOptimizer.Optimize(auth, groupLock);
			return groupLock;
			}

		/// <summary>
		/// Initial functions run once each, then the iterative set repeats while any pass reports
		/// changes, capped at three passes. For example, passes returning 5, 2 and 1 changes stop
		/// after the third pass regardless, while a first pass returning 0 stops at once.
		/// </summary>
		void CheckIntense(OptFunctions OF, Authorities auth, TemplateAnalysis2 ta2)
			{
			foreach(var of1 in OF.Initial)
				{
				of1.Optimize(ta2, auth);
				}
			int call;
			int call2=0;
			do
				{
				call=0;
				call2++;
				foreach(var oinit in OF.Iterative)
					{
					// Each iterative function returns its own number of changes; only the sum
					// decides whether another pass follows.
					call+=oinit.Optimize(ta2, auth);
					}
				}
			while(call>0&&call2<3);


			foreach(var of1 in OF.Final)
				{
				of1.Optimize(ta2, auth);
				}
			}

		ProviderTemplate m_optimized;
		PrepareCompiledTemplate m_prepared;
		ProviderTemplate CreateTemplate(IObserver observer,  GeneratedClass ce,CodeCurator curator)
			{
			if(curator.Compile)
				{ 
				// Checkin and LockOperator are always requested; FactoryNotifyChanges is added
				// only when the observer asks for notifications.
				return curator.CompileTemplate(ce,  CompilerFlags.Checkin | CompilerFlags.LockOperator| (observer.Notify? CompilerFlags.FactoryNotifyChanges:0));
				}
			return null;
			}

		/// <summary>
		/// Lists the names of optimized templates whose SteadyConstantAttribute is true.
		/// </summary>
		public IEnumerable<string> Constants =>
			m_optimized.GetTemplates().Where(x => x.GetAttribute<bool>(SteadyConstantAttribute)).Select(x=>x.Name);
		public ProviderTemplate OptimizedTemplate => m_optimized;
		}

		public static class PVTClass
		{
		/// <summary>
		/// Feststellen, ob die Eingabe direkt oder indirekt (Variable) auf einen Konstanten Operator. zeigt
		/// </summary>
		/// <param name="op">Eingabe</param>
		/// <param name="constantvalue">Konstantenwert</param>
		/// <returns>true... Konstante</returns>
		public static bool IsConstant(this ExOperator op, out double constantvalue)
			{
			// Only a constant holding a double counts; a ConstExOperator with any other value type
			// falls through and returns false with constantvalue 0.
			if(op is ConstExOperator c)
				{
				object constant = c.Constant;
				if(constant is double d)
					{
					constantvalue=d;
					return true;
					}
				}
			else
				{
				// Variable operators defer to their variable, so a variable that resolves to a
				// constant is also reported as constant.
				if(op is Variables.VariableDoubleOperator || op is Variables.VariableFormulaOperator)
					{
					Variables.VariableExOperator varexop = op as Variables.VariableExOperator;
					return varexop.Variable.IsConstant(out constantvalue);
					}
				}
			constantvalue=0;
			return false;
			}
		/// <summary>
		/// Only variable operators can be changeless; literal constants and every other operator
		/// return false.
		/// </summary>
		public static bool IsChangeless(this ExOperator op)
			{
			if(op is Variables.VariableDoubleOperator || op is Variables.VariableFormulaOperator)
				{
				Variables.VariableExOperator varexop = op as Variables.VariableExOperator;
				return varexop.Variable.IsChangeless();
				}
			return false;
			}
		}

	/// <summary>
	/// A standalone double value with no dependencies that always reports mercurial; its
	/// IdentifyCall throws, so it can never be the target of InlineAll.
	/// </summary>
	public class ConstItem : FormulaItem
		{
		public string InitialFormula;
		List<PropertyAnalysis2> m_BaseFor = new List<PropertyAnalysis2>();
		public ConstItem(string name)
			{
			this.name=name;
			templ=new PropertyDataTemplate<double>(name);
			}
		public override VolatileState Volatile(PropertyAnalysis2 pa)
			{
			return VolatileState.mercurial;
			}

		public override int IdentifyCall(List<ExOperator> operations, int start, out int length)
			{
			throw new InvalidOperationException();
			}

		public override IList<PropertyAnalysis2> BaseFor => m_BaseFor;
		public override IList<PropertyAnalysis2> DependsFrom => FormulaItem.EmptyList;
		}
	public class DataItem : FormulaItem
		{
		List<PropertyAnalysis2> m_BaseFor = new List<PropertyAnalysis2>();
		public DataItem(PropertyValueTemplate data)
			{
			name=data.Name;
			this.templ=data;
			}
		public override bool AllowReplaceWithData => false;
		/// <summary>
		/// Returns a value only when every authority has an initial value for the name and all of
		/// them agree. For example, 2, 2, 2 yields 2, while 2 and 3, or one authority without a
		/// value, yields null; with no authorities at all the result is also null.
		/// </summary>
		double? SameInitialValue(Authorities auth, string name)
			{
			double? sameinitialvalue=null;
			foreach(var x in auth.authorities)
				{
				double? y;
				if(x.HasInitialValue(name))
					{
					if(sameinitialvalue==null)
						{
						sameinitialvalue=x.InitialValue<double>(name);
						continue;
						}
					if(x.InitialValue<double>(name)!=sameinitialvalue)
						{
						y=null;
						return y;
						}
					continue;
					}
				y=null;
				return y;
				}
			return sameinitialvalue;
			}
		/// <summary>
		/// Only double data that is not mercurial is handled: agreeing initial values make it an
		/// initial constant, otherwise it becomes changeless. An undefined volatility state throws,
		/// and the method returns true whenever it changed the state.
		/// </summary>
		public bool CheckInitialConstant(Authorities auth, PropertyAnalysis2 pa)
			{
			if(templ.DataType==typeof(double))
				{
				if(pa.Volatile!=VolatileState.mercurial)
					{
					if(pa.Volatile==VolatileState.undefined)
						throw new InvalidOperationException();
					double? sameinitialvalue = SameInitialValue(auth, pa.name);
					if(sameinitialvalue.HasValue)
						pa.SetInitialConstant(sameinitialvalue.Value);
					else
						pa.SetVolatility(VolatileState.changeless);
					return true;
					}

				}
			return false;
			}

		/// <summary>
		/// Data counts as changeless unless it is defined from outside.
		/// </summary>
		public override VolatileState Volatile(PropertyAnalysis2 pa)
			{
			if(!pa.ExternalUse.HasFlag(Properties.op.Definition))
				return VolatileState.changeless;
			return VolatileState.mercurial;
			}

		/// <summary>
		/// Finds the first non-reference variable operator at or after start whose name matches
		/// case-insensitively and that pops nothing from the stack; the match is always one
		/// operator long, and -1 means none.
		/// </summary>
		public override int IdentifyCall(List<ExOperator> operations, int start, out int length)
			{
			length=1;
			for(int i = start; i<operations.Count; i++)
				{
				if(operations[i] is Variables.VariableExOperator v
					&&!(v is Variables.VariableReferenceOperator)
					&&string.Equals(v.Variable.VariableName, name, StringComparison.OrdinalIgnoreCase)
					&&operations[i].StackUse().pop==0)
					{
					return i;
					}
				}
			return -1;
			}
		public override IList<PropertyAnalysis2> BaseFor => m_BaseFor;
		public override IList<PropertyAnalysis2> DependsFrom => FormulaItem.EmptyList;
		}

	[System.Diagnostics.DebuggerDisplay("ExecutableItem {name} BaseFor:{BaseFor.Count} DependsFrom:{DependsFrom.Count} {ExpressionCodeString()}")]
	public class ExecutableItem : FunctionItem
		{
		public ExecutableItem(Variables.PropertyFormulaTemplate pvt) : base(pvt)
			{
			name=pvt.Name;
			}
		/// <summary>
		/// Null until UpdateDependencies runs; it is then reread from the formula template's
		/// Executable.
		/// </summary>
		public Executable exe { get; private set; }
		public string ExpressionCodeString()
			{
			return exe.ToCSharpString(new CodeGeneratorArguments(new CSharpFormatter()) { PrevPeriodCall = new PrevPeriod(false) });
			}

		public override void UpdateDependencies(TemplateAnalysis2 ta, PropertyAnalysis2 pa)
			{
			base.UpdateDependencies(ta, pa);
			exe =(templ as Variables.PropertyFormulaTemplate).Executable;
			}


		internal bool InlineAll(ExecutableItem pInlined)
			{
			return InlineAll(pInlined,pInlined.exe.Operators);
			}
		/// <summary>
		/// InlineAll never inserts the last element of its list, so the trailing null only fills
		/// that slot and just the constant operator is spliced in.
		/// </summary>
		internal bool InlineConst(FormulaItem pInlined, object ConstValue)
			{
			return InlineAll(pInlined, new List<ExOperator> { new ConstExOperator(ConstValue), null });
			}
		/// <summary>
		/// Each call found at or after start is replaced, and the search resumes after the inserted
		/// operators. For example, targets [a, X, b, end] with opInline [c1, c2, end'] become [a,
		/// c1, c2, b, end] with start 1+3-1=3. The result is false when nothing was replaced, and
		/// also when a match at index 0 was replaced by an empty insertion.
		/// </summary>
		internal bool InlineAll(FormulaItem pInlined,List<ExOperator> opInline)
			{
			int length;
			int start=0;
			int index;
			var targetOperands =exe.Operators;
			do
				{
				index  =pInlined.IdentifyCall(targetOperands, start, out length);
				if(index>=0)
					{
					targetOperands.RemoveRange(index, length);
					targetOperands.InsertRange(index, opInline.Take(opInline.Count-1));
					start =index+opInline.Count-1;
					}
				} while (index>=0&&start<targetOperands.Count);
			return start>0;
			}
		/// <summary>
		/// After the operators are substituted, the links are moved: pInlined stops being a base
		/// for pModified, and each of its dependencies becomes a dependency here with pModified
		/// added to its BaseFor.
		/// </summary>
		public void Inline(PropertyAnalysis2 pModified, PropertyAnalysis2 pInlined, string comment)
			{
			InlineAll(pInlined.Item as ExecutableItem);

			pInlined.RemoveBaseForMe(pModified);
			foreach(var item in pInlined.Item.DependsFrom)
				{// add removed links to this element
				DependsFrom.Add(item);
				item.Item.BaseFor.Add(pModified);
				}
			}

		/// <summary>
		/// A pure synonym is a property that is not externally defined, has one dependency, and
		/// whose operators are exactly that one call plus one trailing operator, e.g. [Var B, end].
		/// The method returns true once that shape is found, even when inlining is skipped because
		/// some dependent is not a formula.
		/// </summary>
		public bool FindSynonyms(PropertyAnalysis2 pa)
			{
			var operations = exe.Operators;
			int count = 0;

			if(DependsFrom.Count==1&&!pa.ExternalUse.HasFlag(Properties.op.Definition))
				{
				//eigene Eigenschaft ist erzeugt
				//und bezieht sich auf nur eine andere Eigenschaft
				int length;
				if(DependsFrom[0].Item.IdentifyCall(operations, 0, out length)==0
					&&length+1==operations.Count)
					{
					var tb = DependsFrom[0];
					//Alle ausgehenden Eigenschaften können inlined werden

					//alle ausgehenden Eigenschaften sind formelbehaftet
					if(BaseFor.All(x => x.Item is ExecutableItem))
						{
						// BaseFor is copied because Inline removes entries from it while the loop
						// runs.
						var @base=BaseFor.ToList();
						foreach(var item in @base)
							(item.Item as ExecutableItem).Inline(item, pa, "M006: Inline synonym");

						count++;
						// A synonym of a predecessor keeps its ReplacedBySynonym link but is
						// neither ignored nor tagged with SynonymAttribute.
						if(!(tb.Item is PredecessorItem))
							{ //einfaches Synonym
							pa.ReplacedBySynonym=tb;//Die Beziehung muss aufrecht-
																//erhalten bleiben für OptimizeSynonyms.FindSynonym2
																//wird ansonsten nicht aufgefunden
							pa.Ignore(UsedParts.Member,  "Replaced by Synonym(M006)");
							pa.Item.templ.SetAttribute(AccessorAttributes.SynonymAttribute, tb.name);
							}
						else
							{
							pa.ReplacedBySynonym=tb;
							}
						}
					return true;
					}
				}
			else
				{
				// A constant followed by one trailing operator: externally defined properties
				// become data, and all others become initial constants.
				if(operations.Count==2)//Konstantes Property mit PerDef
					{
					var constitem = (operations[0] as ConstExOperator);
					if(constitem!=null)
						{
						if(pa.ExternalUse.HasFlag(Properties.op.Definition))
							{
							pa.ReplaceWithData();
							return true;
							}
						else
							{
							pa.SetInitialConstant(constitem.Constant);
							return true;
							}
						}
					}
				}

			return false;

			}
		/// <summary>
		/// Expressions of at most three operators are copied into each formula dependent; other
		/// dependents keep their reference. Returns true if anything was inlined.
		/// </summary>
		public bool InlineShort(PropertyAnalysis2 source)
			{
			var operators =exe.Operators;
			bool bModify = false;
			if(operators.Count<=3)
				{
				var @base = BaseFor.ToList();

				foreach(var item in @base)
					{
					if(item.Item is ExecutableItem el)
						{
						el.Inline(item, source, "M007: Inline short expression");
						bModify =true;
						}
					}
				}
			return bModify;
			}
		/// <summary>
		/// Dependencies on always-constant predecessors and on parameters are replaced by their
		/// constant value; a link is dropped only when a replacement actually happened. The list is
		/// copied because RemoveBaseForMe may change DependsFrom.
		/// </summary>
		public bool InlineConst(PropertyAnalysis2 source)
			{
			bool b = false;
			var dc = DependsFrom.ToList();
			foreach(var item in dc)
				{
				if(item.Item is PredecessorItem item2 &&item2.bAlwaysConstant)
					{
					if(InlineConst(item.Item, item.ConstantValue))
						{
						item.RemoveBaseForMe(source);
						b =true;
						}
					}
				else if(item.Item is ParameterItem)
					{
					if(InlineConst(item.Item, item.ConstantValue))
						{
						item.RemoveBaseForMe(source);
						b =true;
						}
					}
				}

			return b;
			}


		/// <summary>
		/// Each ParamExOperator must directly follow a constant holding the parameter name, which
		/// is why the loop starts at 1. The name is resolved in the Parameter template, rewritten
		/// to the template's own name if it differs, and the call becomes a "_param_" relation of
		/// the same arity. A missing or unknown name throws InvalidProgramException.
		/// </summary>
		public bool InlineParamaterToRelation(PropertyAnalysis2 source, Authorities auth)
			{
			var operators = exe.Operators;
			bool b = false;
			for(int i = 1; i<operators.Count; i++)
				{
				var el = operators[i] as Variables.ParamExOperator;
				if(el!=null)
					{
					var constname = operators[i-1] as ConstExOperator;
					if(constname==null)
						throw new InvalidProgramException("Parameter Name missing");

					var pvalue = auth.Parameter.Template.GetTemplate((constname.Constant.ToString()));
					if(pvalue ==null)
						throw new InvalidProgramException($"Parameter {constname.Constant} not found");

					if(pvalue.Name!=constname.Constant.ToString())
						{
						operators[i-1]=new ConstExOperator(pvalue.Name);
						}
					operators[i] =new RelationExOperator("_param_", el.Arity);
					b =true;
					}
				}
			return b;
			}

		public bool InlineVersionTest(PropertyAnalysis2 source, TemplateAnalysis2 ta2)
			{
			return false;
			}

		public bool SelfReferringPredecessor(PropertyAnalysis2 source)
			{
			var operators =exe.Operators;
			//Dieses Property hängt nur vom Vorjahreswert dieses Properties ab

			int length;
			// Matches a property whose only dependency is its own predecessor, with three
			// operators and the predecessor call first.
			bool found = (DependsFrom.Count==1&&source.DependingPredecessor==DependsFrom[0]&&
				operators.Count==3&& source.DependingPredecessor.Item.IdentifyCall(operators, 0, out length)==0);
			if(found)
				{
				// FirstValue is read before ReplaceWithConst changes the predecessor, and
				// DependingPredecessor is cleared last because the lines before it still use it.
				DependsFrom[0].RemoveBaseForMe(source);
				source.SetInitialConstant((source.DependingPredecessor.Item as PredecessorItem).FirstValue);
				(source.DependingPredecessor.Item as PredecessorItem).ReplaceWithConst(source.DependingPredecessor);
				source.DependingPredecessor=null;
				}
			return found;
			}


		/// <summary>
		/// Returns null for any operator that is not a variable operator.
		/// </summary>
		protected string VariableName(ExOperator ex)
			{
			var v1 = ex as Variables.VariableExOperator;
			if(v1==null)
				return null;
			return v1.Variable.VariableName;
			}
		/// <summary>
		/// Same matching as in DataItem, except that variable reference operators also match here.
		/// </summary>
		public override int IdentifyCall(List<ExOperator> operations, int start, out int length)
			{
			length=1;
			for(int i = start; i<operations.Count; i++)
				{
				var v = operations[i] as Variables.VariableExOperator;
				if(v!=null
					&&string.Equals(v.Variable.VariableName, name, StringComparison.OrdinalIgnoreCase)
					&&operations[i].StackUse().pop==0)
					{
					return i;
					}
				}
			return -1;
			}
		/// <summary>
		/// Formulas marked with InternalAttribute may not be turned into data.
		/// </summary>
		public override bool AllowReplaceWithData => !templ.GetAttribute<bool>(AccessorAttributes.InternalAttribute);

		}
	/// <summary>
	/// A node in the property dependency graph: DependsFrom holds what this item reads, and BaseFor
	/// holds the properties that read it.
	/// </summary>
	[System.Diagnostics.DebuggerDisplay("FormulaItem {name} BaseFor:{BaseFor.Count} DependsFrom:{DependsFrom.Count}")]
	public abstract class FormulaItem
		{
		public string name { get; set; }
		protected FormulaItem()
			{
			}

		/// <summary>
		/// Shared read-only empty list; adding to it throws NotSupportedException, so items
		/// returning it cannot gain dependencies.
		/// </summary>
		protected static IList<PropertyAnalysis2> EmptyList = new ReadOnlyCollection<PropertyAnalysis2>(new List<PropertyAnalysis2>());
		public abstract IList<PropertyAnalysis2> BaseFor { get; }

		public abstract IList<PropertyAnalysis2> DependsFrom { get; }

		public virtual void UpdateDependencies(TemplateAnalysis2 ta, PropertyAnalysis2 pa)
			{
			}
		public abstract VolatileState Volatile(PropertyAnalysis2 pa);
		public Evdavik.Properties.PropertyValueTemplate templ { get; protected set; }
		public bool HasTemplate =>templ!=null;

		/// <summary>
		/// A missing template makes both Writeable and SteadyConstant false instead of throwing.
		/// </summary>
		public bool Writeable =>templ?.Writeable==true;
		public bool SteadyConstant =>templ?.SteadyConstant()==true;

		/// <summary>
		/// Returns the index of the first reference to this item at or after start, or -1, and sets
		/// length to the number of operators a replacement must remove.
		/// </summary>
		public abstract int IdentifyCall(List<ExOperator> operations, int start, out int length);
		public virtual bool AllowReplaceWithData => true;
		}
	}
