/*
 * Exercises the distribution editors, the distribution registry and its cabinet, a time-series
 * random walk, and the inventory's event and period handling. Editor tests drive Windows Forms
 * boxes the way a user does. Text is written into a box found by field name or by position, then
 * the protected validation handler runs, and accepted values flow into the bound illustration. A
 * factory then turns that illustration into a distribution. The translator, distribution registry
 * and time-series definitions are process-wide state, so constructors set them before each test
 * and registry entries are added only when missing.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Evdavik.BaseCtrl;
using Evdavik.Destiny;
using Evdavik.Distribution;
using Evdavik.Inventory;
using Evdavik.Properties;
using Evdavik.TimeSeries;
using Evdavik.TimeSeries.Processes.EpsProcesses;
using teldarel.common;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Distribution editors (015/069): typed values build the distribution, invalid input is refused.</summary>
	public class SimBDistributionTests
	{
		/// <summary>
		/// Number formats handed to every editor through SetParameter in Edit.
		/// </summary>
		static readonly INumberFormatCluster Formats = new GenericFormatCluster(new currency { text = "" });

		/// <summary>
		/// xUnit builds a new instance per test, so the design-time translator is installed on the
		/// shared Central instance before each test runs.
		/// </summary>
		public SimBDistributionTests() { Evdavik.Central.Instance.Set(Evdavik.Sole.Translator, (Evdavik.ILocalizeString)new Evdavik.GlobalRes.DesignTimeStrings()); }

		/// <summary>Types text into an editor's box and leaves it, as the user does.</summary>
		static DoubleBox Type(Control editor, string box, string text)
		{
			// Looks the box up by field name, public or not, so tests can reach editor fields that
			// are not exposed; a wrong name makes GetField return null and the GetValue call then
			// throws.
			return Enter((DoubleBox)editor.GetType().GetField(box, BindingFlags.Instance | BindingFlags.NonPublic | BindingFlags.Public).GetValue(editor), text);
		}

		static DoubleBox Enter(DoubleBox b, string text)
		{
			b.Text = text;
			// OnValidating is protected on Control, so reflection calls it directly; this is the
			// step that parses the text, fills ErrorText on refusal and otherwise passes the value
			// on, as happens when focus leaves the box.
			typeof(Control).GetMethod("OnValidating", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(b, new object[] { new CancelEventArgs() });
			return b;
		}

		static T Edit<T>(DistributionFactory f, out Control editor) where T : Illustration
		{
			// The illustration holds the parameters the editor writes into; the type argument must
			// match what the factory creates or the cast throws.
			var p = (T)f.CreateIllustration();
			var e = f.CreateControl();
			// Binding the illustration to the editor is what makes later validated input land in
			// the returned object.
			e.SetParameter(p, Formats);
			editor = (Control)e;
			return p;
		}

		[Fact]
		public void NormalEditorBuildsNormalDistributionAndRefusesNegativeDeviation()
		{
			var f = new Normalverteilung();
			var p = Edit<IllustrateNormal>(f, out var editor);
			Type(editor, "hoehe", "200");
			// A negative deviation is refused: the box reports an error and the illustration keeps
			// its starting value of zero.
			Assert.NotEqual("", Type(editor, "StdAbwAbsolute", "-5").ErrorText);
			Assert.Equal(0, p.DevAbsolute);
			Type(editor, "StdAbwAbsolute", "20");

			// The factory reads the illustration, so the typed 200 becomes Mu and the accepted 20
			// becomes Sigma.
			var d = Assert.IsType<NormalDistribution>(f.CreateDistribution(p));
			Assert.Equal(200, d.Mu);
			Assert.Equal(20, d.Sigma);
		}

		[Fact]
		public void LogNormalEditorRefusesNegativeDeviation()
		{
			var f = new LogNormalverteilung();
			var p = Edit<IllustrateLogNormal>(f, out var editor);
			Type(editor, "hoehe", "100");
			Assert.NotEqual("", Type(editor, "StdAbwAbsolute", "-1").ErrorText);
			Type(editor, "StdAbwAbsolute", "10");

			Assert.IsType<LogNormalDistribution>(f.CreateDistribution(p));
			// The accepted 10, not the refused -1, is what the illustration reports as its
			// absolute deviation.
			Assert.Equal(10, p.GetDevAbsolute());
		}

		[Fact]
		public void PertEditorBuildsPertAndReportsMaxBelowMode()
		{
			var f = new BetaPertverteilung();
			var p = Edit<IllustratePert>(f, out var editor);
			Type(editor, "DBPertMin", "10");
			Type(editor, "DBPertNorm", "20");
			Type(editor, "DBPertMax", "15");
			// Max 15 below the mode 20 is reported in the message Validate returns; an empty
			// string means valid, as the next check shows once Max is raised to 60.
			Assert.Contains("Max < Plan", p.Validate());

			Type(editor, "DBPertMax", "60");
			Assert.Equal("", p.Validate());
			Assert.IsType<PERTDistribution>(f.CreateDistribution(p));
		}

		[Fact]
		public void PertMeanWeightsTheModeByLambda()
		{
			// With the mode weighted four times, (10 + 4 × 20 + 60) / 6 = 150 / 6 = 25.
			Assert.Equal(25, new IllustratePert { Min = 10, Mod = 20, Max = 60 }.Erwartungswert());
		}

		[Fact]
		public void MetaParetoNormalWithoutPowerAndLimitDoesNotThrow()
		{
			// The registry is the process-wide one from Central, so other tests see what is
			// registered here; "fix" is added only when no earlier test did.
			var reg = (Distributions)Evdavik.Central.Instance.Get(Evdavik.Distribution.Sole.Distributions);
			if (reg.GetSafe("fix") == null) reg.Register(new Evdavik.Distribution.Fix());
			var f = new MetaNormalParetoNormalVerteilung();
			var p = (VerteilungMetaParetoNormal)f.CreateIllustration();
			// Only these two cabinets get values; the other inputs stay at their defaults, which
			// must still produce a distribution rather than throw.
			p.ew = new Cabinet { FixedValue = 100 };
			p.DevAbsolute = new Cabinet { FixedValue = 10 };
			Assert.NotNull(f.CreateDistribution(p));
		}

		[Fact]
		public void ParetoEditorBuildsParetoAndRefusesNegativeExponent()
		{
			var f = new ParetoVerteilung();
			var p = Edit<IllustratePareto>(f, out var editor);
			Type(editor, "QuantilBox", "50");
			// -2 is refused with an error text before the valid 3 is entered.
			Assert.NotEqual("", Type(editor, "PotenzBox", "-2").ErrorText);
			Type(editor, "PotenzBox", "3");

			// The quantile box feeds Alpha (50) and the exponent box feeds Beta (3).
			var d = Assert.IsType<ParetoDistribution>(f.CreateDistribution(p));
			Assert.Equal(3, d.Beta);
			Assert.Equal(50, d.Alpha);
		}

		[Fact]
		public void TriangleEditorBuildsTriangleAndReportsModeBelowMin()
		{
			var f = new Dreiecksverteilung();
			var p = Edit<IllustrateDreieck>(f, out var editor);
			// This editor's boxes are taken by position from its first child container, in the
			// order min, mode, max that the checks below rely on.
			var boxes = editor.Controls[0].Controls.OfType<DoubleBox>().ToArray();
			Enter(boxes[0], "10");
			Enter(boxes[1], "5");
			Enter(boxes[2], "60");
			// A mode of 5 below the min of 10 gives the "Plan < Min" message.
			Assert.Contains("Plan < Min", p.Validate());

			Enter(boxes[1], "20");
			Assert.Equal("", p.Validate());
			// Triangle mean (10 + 20 + 60) / 3 = 30.
			Assert.Equal(30, p.Erwartungswert());
			Assert.IsType<TriangularDistribution>(f.CreateDistribution(p));
		}

		[Fact]
		public void CabinetPicksDistributionFromTheRegistry()
		{
			var reg = (Distributions)Evdavik.Central.Instance.Get(Evdavik.Distribution.Sole.Distributions);
			if (reg.GetSafe("normal") == null) reg.Register(new Normalverteilung());
			// Picked names a registry entry, and PickedIllustration yields that entry's
			// illustration, here a normal one.
			var c = new Cabinet { Picked = "normal" };
			var p = (IllustrateNormal)c.PickedIllustration;
			p.ew = 5;
			// With only the value set and the deviation still at its default of zero, the normal
			// collapses to a Constant.
			Assert.IsType<Constant>(c.CreateDistribution());
			// An unknown name with the second argument true throws InvalidOperationException
			// instead of returning null.
			Assert.Throws<InvalidOperationException>(() => c.GetIllustration("nosuch", true));
		}

		[Fact]
		public void FixedCabinetValueSurvivesSaveAndLoad()
		{
			var reg = (Distributions)Evdavik.Central.Instance.Get(Evdavik.Distribution.Sole.Distributions);
			if (reg.GetSafe("fix") == null) reg.Register(new Evdavik.Distribution.Fix());
			var ser = new System.Xml.Serialization.XmlSerializer(typeof(Cabinet));
			var w = new System.IO.StringWriter();
			// One third has no exact binary form, so the exact equality below needs the saved text
			// to keep full double precision.
			ser.Serialize(w, new Cabinet { FixedValue = 1.0 / 3 });
			var c = (Cabinet)ser.Deserialize(new System.IO.StringReader(w.ToString()));
			Assert.Equal(1.0 / 3, c.FixedValue);
		}

		[Fact]
		public void LegacyRelativeSpreadOfAnAbsoluteNormalIsLoaded()
		{
			var reg = (Distributions)Evdavik.Central.Instance.Get(Evdavik.Distribution.Sole.Distributions);
			if (reg.GetSafe("normal") == null) reg.Register(new Normalverteilung());
			// Absolute is true, yet stdabw holds 0.1, a relative spread; loading must turn it into
			// 0.1 × 200 = 20.
			var xml = "<Cabinet><Picked>normal</Picked><Normal><Name>normal</Name><Absolute>true</Absolute><ew>200</ew><stdabw>0.1</stdabw></Normal></Cabinet>";
			var c = (Cabinet)new System.Xml.Serialization.XmlSerializer(typeof(Cabinet)).Deserialize(new System.IO.StringReader(xml));
			var p = (IllustrateNormal)c.PickedIllustration;
			Assert.Equal(200, p.ew);
			// Compared to six decimals because 0.1 × 200 is not exact in floating point.
			Assert.Equal(20, p.GetDevAbsolute(), 6);
		}
	}

	/// <summary>Time series (083): a random walk is simulated over the years.</summary>
	public class SimBTimeSeriesTests
	{
		/// <summary>
		/// Minimal series definition with ID "rf" and no limits or bounds, so the simulation can
		/// resolve the series it is asked for.
		/// </summary>
		class Def : ITSDef
		{
			public string group => "g";
			public string ID => "rf";
			public string label => "rf";
			public RFLimits Limits => null;
			public double? MaxValue => null;
			public double? MinValue => null;
		}

		public SimBTimeSeriesTests()
		{
			Evdavik.Central.Instance.Set(Evdavik.Sole.Translator, (Evdavik.ILocalizeString)new Evdavik.GlobalRes.DesignTimeStrings());
			// Replaces the definition source with one that holds only Def; this must happen before
			// an RFSimulation is built.
			TSSetup._Definitions = () => new Evdavik.TimeSeries.Data.RFSysDefinitions(new ITSDef[] { new Def() });
		}

		[Fact]
		public void RandomWalkSpreadGrowsOverTheYears()
		{
			// A random-walk step with normal noise, completed by the direct, no-formula and
			// unlimited links.
			var chain = new RFProcessChain(new RFRandomWalk(), new RFNormal());
			chain.Add(new RFProcessDirect());
			chain.Add(new RFNoFormula());
			chain.Add(new RFLimitUnlimited());
			var param = new RFParameterSet();
			// The parameter set is validated against the chain while still empty; sigma and the
			// value for period -1 are assigned afterwards.
			chain.Validate(param);
			param["sigma"] = 1.0;
			param["Y", -1, ParamType.Double] = 100.0;

			var sim = new RFSimulation("rf", chain, param, new[] { 0.05 }, new[] { "R" });
			sim.Run();

			// The first result is picked by its period name, the last simply by its position in
			// the list.
			var first = sim.ergebnisse.First(r => r.Name.Period == 0);
			var last = sim.ergebnisse.Last();
			Assert.InRange(first.mw, 99, 101);
			// A random walk's spread grows with the square root of the number of steps, so after
			// several years the last mabw exceeds twice the first.
			Assert.True(last.mabw > 2 * first.mabw);
		}
	}

	/// <summary>Inventory (047): article events change the article's snapshots over time.</summary>
	public class SimBInventoryTests
	{
		/// <summary>
		/// Shared snapshot template with the single double value "Marktwert"; every spots
		/// collection and provider in these tests comes from it.
		/// </summary>
		static readonly PropertyTemplate Template = CreateTemplate();

		static PropertyTemplate CreateTemplate()
		{
			var t = new PropertyTemplate<SnapShot>();
			t.AddValue(new PropertyDataTemplate<double>("Marktwert"));
			// Initialize runs only after all values have been added.
			t.Initialize();
			return t;
		}

		/// <summary>
		/// Plan entries need only an end date here; EventContext.plan holds them and PeriodCreator
		/// cuts one year per entry.
		/// </summary>
		public class Plan { public DateTime startdate, enddate; }

		class Buy : ArticleEvent
		{
			public double amount;
			public override void Action(EventArguments args)
			{
				// Each buy takes the next snapshot and adds to it, so amounts build up across
				// events: 10, then 10 + 5 = 15.
				var ss = args.Spots.Next();
				ss["Marktwert"] += amount;
				// Stamping time and label is what lets At and EventLabel find this snapshot later.
				ss.at = Time;
				ss.EventLabel = Label;
			}
		}

		class Position : Article
		{
			public DateTime second = new DateTime(2021, 6, 1);
			/// <summary>
			/// The preview gets its own spots from the shared template.
			/// </summary>
			public Position() { Preview.Spots = CreateSpots(Template, null); }
			public override void RebuildEvents(Trajectory p, EventContext ec)
			{
				// Clearing first lets RebuildEvents run repeatedly without doubling events; the
				// later buy is added first, so the checks below also show that events apply in
				// time order, not insertion order.
				p.Events.Clear();
				p.Events.Add(new Buy { Label = "b2", amount = 5, Time = second });
				p.Events.Add(new Buy { Label = "b1", amount = 10, Time = new DateTime(2020, 6, 1) });
			}
		}

		[Fact]
		public void InventoryRecordsArticleEventsOverTime()
		{
			var inv = new Inventar { Name = "A" };
			var a = new Position();
			inv.List.Add(a);
			inv.UpdateAll();

			var spots = a.Preview.Spots;
			// Before any buy the value is 0, after the first it is 10, and after the second the
			// label is b2 and the current value 15.
			Assert.Equal(0, spots.At(new DateTime(2020, 1, 1))["Marktwert"]);
			Assert.Equal(10, spots.At(new DateTime(2020, 12, 31))["Marktwert"]);
			Assert.Equal("b2", spots.At(new DateTime(2022, 1, 1)).EventLabel);
			Assert.Equal(15, spots.Current()["Marktwert"]);
		}

		/// <summary>Reads the group total after both simulation threads have written theirs.</summary>
		class SumReader : ArticleEvent
		{
			public PropertyProvider sum;
			public System.Threading.Barrier both;
			public double seen;
			/// <summary>
			/// Names the value whose group total this event reads.
			/// </summary>
			public override System.Collections.Generic.IEnumerable<string> NeedsGroupSum() => new[] { "Marktwert" };
			/// <summary>
			/// Waits, for at most ten seconds, until the other thread's reader arrives, so each
			/// reads its sum only after both threads have applied their buys.
			/// </summary>
			public override void Action(EventArguments args) { both.SignalAndWait(10000); seen = sum["Marktwert"]; }
		}

		class Fund : Article
		{
			public System.Collections.Generic.List<SumReader> readers = new System.Collections.Generic.List<SumReader>();
			public override void RebuildEvents(Trajectory p, EventContext ec)
			{
				// the first thread's copy buys 10, the second's 20
				p.Events.Add(new Buy { amount = 10 * (readers.Count + 1), Time = new DateTime(2020, 3, 1) });
				// Every call adds a reader; the first creates a barrier for two participants and
				// later calls reuse it, so both thread copies meet at the same barrier.
				readers.Add(new SumReader { sum = ec.InventorySum, both = readers.FirstOrDefault()?.both ?? new System.Threading.Barrier(2), Time = new DateTime(2020, 6, 1) });
				p.Events.Add(readers.Last());
			}
		}

		[Fact]
		public void EachSimulationThreadSumsItsOwnInventory()
		{
			var fund = new Fund();
			var inv = new Inventar { Name = "A" };
			inv.List.Add(fund);
			var ec = new EventContext { plan = new[] { new Plan { enddate = new DateTime(2020, 12, 31) } }, InventorySum = Template.CreateProvider(true) };
			var effect = new InvEffect(inv, ec, Template, new ArticleDefinition { Classification = new ArticleGroup { Name = "A" } });
			// One staged action each for thread 0 and thread 1, both from the same effect.
			var actions = new[] { 0, 1 }.Select(t => effect.CreateStagedAction(new Evdavik.Sim.ActionCreateParam { thread = t, stage = Evdavik.Sim.StageID.regular })).ToArray();
			// period 0; no position is mapped, so the parameter is not read further
			var param = (Evdavik.Sim.ActionParameter)System.Runtime.Serialization.FormatterServices.GetUninitializedObject(typeof(Evdavik.Sim.ActionParameter));
			// LongRunning gives each action its own thread, so both can block on the barrier at
			// once instead of one waiting for the other to finish.
			System.Threading.Tasks.Task.WaitAll(actions.Select(a => System.Threading.Tasks.Task.Factory.StartNew(() => a.Action(param), System.Threading.Tasks.TaskCreationOptions.LongRunning)).ToArray());
			// Each reader sees only its own thread's buy, 10 or 20; one total shared between
			// threads would have shown 30.
			Assert.Equal(new[] { 10.0, 20.0 }, fund.readers.Select(r => r.seen));
		}

		[Fact]
		public void PeriodCreatorCutsEventsIntoPlanYears()
		{
			var inv = new Inventar { Name = "A" };
			inv.List.Add(new Position());
			var ec = new EventContext { trajectory = inv };
			ec.plan = new[] { new Plan { enddate = new DateTime(2020, 12, 31) }, new Plan { enddate = new DateTime(2021, 12, 31) } };
			// Events are rebuilt by hand because PeriodCreator works from the events the
			// trajectories already hold.
			foreach (var tr in inv.TrajectoryInventar) tr.Article.RebuildEvents(tr, ec);

			// Years has one entry per plan element, each a list of periods.
			var years = new PeriodCreator(ec, true, Template).Years;

			Assert.Equal(2, years.Length);
			// Running only the first year's periods applies the first buy of 10 but not the later
			// one of 5.
			foreach (var period in years[0]) period.Action();
			Assert.Equal(10, inv.TrajectoryInventar.Single().Spots.Current()["Marktwert"]);
		}

		[Fact]
		public void PeriodCreatorKeepsAPlanYearWithoutEvents()
		{
			var inv = new Inventar { Name = "A" };
			inv.List.Add(new Position { second = new DateTime(2022, 6, 1) });
			var ec = new EventContext { trajectory = inv };
			ec.plan = new[] { new Plan { enddate = new DateTime(2020, 12, 31) }, new Plan { enddate = new DateTime(2021, 12, 31) }, new Plan { enddate = new DateTime(2022, 12, 31) } };
			foreach (var tr in inv.TrajectoryInventar) tr.Article.RebuildEvents(tr, ec);

			var years = new PeriodCreator(ec, true, Template).Years;

			// the purchase of 2022 falls in the third year, none in the second
			Assert.Equal(3, years.Length);
			// The middle year is kept as an empty entry so later years keep their positions.
			Assert.Empty(years[1]);
		}
	}
}
