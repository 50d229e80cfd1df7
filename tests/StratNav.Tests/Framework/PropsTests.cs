/*
 * Builds property templates from data and formula values and checks how they behave. Formula text
 * is parsed, evaluated and its dependencies found, attribute and XML forms keep NaN and infinity,
 * templates are compiled into generated classes, and ConstantAnalysis folds constants. The
 * Template helper adds the values and then calls Initialize, which the tests need before they
 * create providers. The optimiser tests pair a Curator that compiles generated code with a Step
 * authority that claims positions, and they read the folded template through OptimizedTemplate.
 */
using System.Collections.Generic;
using System.Linq;
using Evdavik.Algebra.Optimization;
using Evdavik.Algebra.Variables;
using Evdavik.Compiler;
using Evdavik.Properties;
using Xunit;

namespace StratNav.Tests
{
	public class PropsTests
	{
		static PropertyTemplate<PropertyProvider> Template(params PropertyValueTemplate[] values)
		{
			// The formulas are parsed during AddValues or Initialize, so a syntax error surfaces
			// inside this helper.
			var t = new PropertyTemplate<PropertyProvider>("PropsTests");
			t.AddValues(values);
			t.Initialize();
			return t;
		}

		[Fact]
		public void FormulaTextIsParsedAndEvaluated()
		{
			var t = Template(new PropertyDataTemplate<double>("A"), new PropertyDataTemplate<double>("B"),
				new PropertyFormulaTemplate<double>("C", "A*2+B/4"));
			var pp = t.CreateProvider(true);
			pp["A"] = 3;
			pp["B"] = 10;
			// With A 3 and B 10, 3*2 + 10/4 = 6 + 2.5 = 8.5, compared to 9 decimal places.
			Assert.Equal(8.5, pp["C"], 9);
		}

		[Fact]
		public void FormulaWithSyntaxErrorIsReportedWithItsName()
		{
			var e = Assert.Throws<System.InvalidOperationException>(() =>
				Template(new PropertyDataTemplate<double>("A"), new PropertyFormulaTemplate<double>("C", "A*(2+")));
			// The exception message is prefixed with the name of the failing formula.
			Assert.Contains("C: ", e.Message);
		}

		[Fact]
		public void FormulaDependsOnTheOperandsOfAConvertedComparison()
		{
			var t = Template(new PropertyDataTemplate<double>("A"), new PropertyDataTemplate<double>("B"),
				new PropertyFormulaTemplate<double>("C", "A>B"));
			// "A>B" is a comparison inside a double formula, and C still depends on both of its
			// operands.
			Assert.Equal(new[] { "A", "B" }, t.GetTemplate("C").DependsFrom().Select(d => d.Item).OrderBy(x => x));
		}

		[Fact]
		public void NumericAttributeKeepsNaNAcrossTextForm()
		{
			var pvt = new PropertyDataTemplate<double>("A");
			pvt.SetAttributeNumeric(AccessorAttributes.ConstantValueAttribute, double.NaN);
			// NaN is stored as the text "double.NaN" and parsed back to NaN by ConstantValue.
			Assert.Equal("double.NaN", pvt.GetAttribute(AccessorAttributes.ConstantValueAttribute));
			Assert.True(double.IsNaN(pvt.ConstantValue()));
		}

		[Fact]
		public void InfiniteValueIsKeptAcrossXml()
		{
			var t = Template(new PropertyDataTemplate<double>("A"));
			var pp = t.CreateProvider(true);
			pp["A"] = double.PositiveInfinity;
			var copy = t.CreateProvider(true);
			// The copy is filled from the XML elements of pp, written with all saving options, so
			// +Infinity has to survive the XML form.
			copy.otherElements = pp.XmlElements(ProviderTemplate.SavingOptions.all);
			Assert.Equal(double.PositiveInfinity, copy["A"]);
		}

		[Fact]
		public void TemplateIsCompiledAtRunTime()
		{
			var t = Template(new PropertyDataTemplate<double>("A"), new PropertyDataTemplate<double>("B"),
				new PropertyFormulaTemplate<double>("C", "A*2+B/4"));
			var env = new CodeEnvironment("StratNav.Tests.Generated");
			// The generated class derives from PropertyProvider and takes t as its template, so
			// the compiled provider is a PropsItem that computes the same 8.5.
			var gc = new GeneratedClass("PropsItem", typeof(PropertyProvider)) { template = t };
			gc.AddSection(new MemberCodeSection());
			env.classes.Add(gc);
			var compiled = PrepareCompiledTemplate.SingleTemplate(env, new CompilerOptions());
			var pp = compiled.CreateProvider(true);
			Assert.Equal("PropsItem", pp.GetType().Name);
			pp["A"] = 3;
			pp["B"] = 10;
			Assert.Equal(8.5, pp["C"], 9);
		}

		/// <summary>The result blob generated for a class is compiled with it, also with more than 255 stages (not one byte each).</summary>
		[Fact]
		public void ResultBlobIsCompiled()
		{
			// Converts a fresh name to a stage ID on each pass, from the current IDCount up to
			// 255, so more than 255 stages exist before the result blob section is generated.
			for (int i = Evdavik.IDType<Evdavik.Sim.Stage>.IDCount; i <= 255; i++) { Evdavik.IDType<Evdavik.Sim.Stage> s = "PropsTestsStage" + i; }
			var t = Template(new PropertyDataTemplate<double>("A"));
			var env = new CodeEnvironment("StratNav.Tests.Blob");
			var gc = new GeneratedClass("BlobItem", typeof(PropertyProvider)) { template = t };
			gc.AddSection(new MemberCodeSection());
			// The blob section gets empty result and condition technique arrays and is compiled
			// together with the member section.
			gc.AddSection(new Evdavik.Sim.ResultBlobSection(new Evdavik.Sim.ResultTechnique[0], new Evdavik.Sim.ConditionTechnique[0]));
			env.classes.Add(gc);
			Assert.Equal("BlobItem", PrepareCompiledTemplate.SingleTemplate(env, new CompilerOptions()).CreateProvider(true).GetType().Name);
		}

		class Curator : CodeCurator
		{
			public Curator()
			{
				defaultnamespace = "StratNav.Tests.Optimized";
				// Builds each environment with an import of Evdavik.Properties, so the generated
				// code can refer to the property types.
				CreateEnv = (ns, classes) =>
				{
					var env = new CodeEnvironment(ns);
					env.imports.Add("Evdavik.Properties");
					env.classes.AddRange(classes);
					return env;
				};
			}
			public override bool Compile => true;
		}

		class Observer : IObserver
		{
			/// <summary>
			/// ConstantAnalysis assigns this analysis, and the tests read K's state from it.
			/// </summary>
			public TemplateAnalysis2 Analysis { get; set; }
			public bool Notify => false;
			public EffectedPositions CreateEffectedPositions() => new EffectedPositions();
		}

		/// <summary>One step that sets A and reads C, as a simulation effect does.</summary>
		class Step : IExecutive, IAuthority
		{
			public ushort Rank => 1;
			/// <summary>
			/// A is written and C is read at rank 1, so A counts as changing during the run while K
			/// is touched by no claim.
			/// </summary>
			public void Claim(EffectedPositions ep)
			{
				ep.Add("A", op.Write, Rank);
				ep.Add("C", op.Read, Rank);
			}
			public IEnumerable<IExecutive> Executives() => new IExecutive[] { this };
			public T InitialValue<T>(string name) => default(T);
			public bool HasInitialValue(string name) => false;
			public void AddLock(string name, int rank) { }
			public void AddUnlock(string name, int rank) { }
		}

		[Fact]
		public void UnionLeavesTheOtherClaimsUnchanged()
		{
			var claims = new EffectedPositions();
			claims.Add("A", op.Read);
			var ep = new EffectedPositions();
			// UnionWith copies the claims, so writing A into ep leaves claims with only its Read.
			ep.UnionWith(claims);
			ep.Add("A", op.Write, 1);
			Assert.False(claims.Contains("A", op.Write));
		}

		[Fact]
		public void OptimiserFoldsConstantsOfATemplate()
		{
			var t = Template(new PropertyDataTemplate<double>("A"),
				new PropertyFormulaTemplate<double>("K", "2*3"),
				new PropertyFormulaTemplate<double>("C", "A*K+0"));
			var curator = new Curator { Authorities = new Authorities { authorities = new IAuthority[] { new Step() }, Parameter = Template().CreateProvider(true) } };
			var ce = new GeneratedClass("OptItem", typeof(PropertyProvider)) { template = t };
			ce.AddSection(new MemberCodeSection());
			curator.classes.Add(ce);
			var observer = new Observer();

			// Analyses the generated class against the curator's Step authority and builds an
			// optimized template.
			var ca = new ConstantAnalysis(observer, ce, new ICodeGenerator[0], false, ConstantAnalysis.OptFunctions, curator, false, null);

			var k = observer.Analysis.All["K"];
			// K = 2*3 has no varying input, so it becomes a steady constant of 6.
			Assert.Equal(VolatileState.steadyconstant, k.Volatile);
			Assert.Equal(6.0, k.ConstantValue);
			var pp = ca.OptimizedTemplate.CreateProvider(true);
			pp["A"] = 1.5;
			// C = A*K+0 with A 1.5 gives 1.5*6 + 0 = 9.
			Assert.Equal(9.0, pp["C"], 9);
		}

		[Fact]
		public void OptimiserKeepsTheReciprocalOfAProduct()
		{
			var t = Template(new PropertyDataTemplate<double>("A"), new PropertyFormulaTemplate<double>("C", "1/(A*A)"));
			var curator = new Curator { Authorities = new Authorities { authorities = new IAuthority[] { new Step() }, Parameter = Template().CreateProvider(true) } };
			var ce = new GeneratedClass("RecItem", typeof(PropertyProvider)) { template = t };
			ce.AddSection(new MemberCodeSection());
			curator.classes.Add(ce);

			var ca = new ConstantAnalysis(new Observer(), ce, new ICodeGenerator[0], false, ConstantAnalysis.OptFunctions, curator, false, null);

			var pp = ca.OptimizedTemplate.CreateProvider(true);
			pp["A"] = 2;
			// With A 2, 1/(2*2) = 0.25; the optimised reciprocal of the product keeps that value.
			Assert.Equal(0.25, pp["C"], 9);
		}
	}
}
