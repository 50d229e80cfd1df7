using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using Evdavik.Services;
using teldarel.data;
using Debugger = Evdavik.Sim.Debugger;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>A simulation run of the program in the debug viewer (stubs/DebugViewer over 023 RemoteDbg).</summary>
	public partial class StratNavCommandTests
	{
		[Fact]
		public void Simulation_WritesTheWatchedItemsToTheDebugViewer() => F.Run(typeof(StratNavCommandTests), nameof(Debug_));
		static void Debug_()
		{
			DocumentWithOneRisk();
			var options = Evdavik.Aggr.SimOptions.CurrentInstance;
			var (loops, threads) = (options.loops, options.NumThreads);
			options.loops = 20;
			options.NumThreads = 1; // a debug session follows a run of one thread
			var installed = Debugger.MyDebugger;
			string log = Path.GetTempFileName();
			try
			{
				// no viewer listens: the run as without a debugger
				SeedAsMainDoes("42");
				var plain = Simulate();
				Debugger.MyDebugger = null;
				SeedAsMainDoes("42");
				Assert.Equal(Simulate(), plain);
				Debugger.MyDebugger = installed;

				var dir = System.AppDomain.CurrentDomain.BaseDirectory;
				var viewer = Process.Start(new ProcessStartInfo("mono", "\"" + Path.Combine(dir, "DebugViewer.exe") + "\" \"" + log + "\" ErgebnisVorSteuer Umsatz")
				{ UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true });
				try
				{
					Assert.Equal("ready", viewer.StandardOutput.ReadLine());
					SeedAsMainDoes("42");
					Assert.Equal(plain, Simulate());
				}
				finally
				{
					viewer.StandardInput.Close();
					viewer.WaitForExit(10000);
				}
				// the table of the watched items: a row a loop (one period, one alternative), the values the run had
				var lines = File.ReadAllLines(log);
				Assert.Contains(lines, l => l.StartsWith("CreateTable|S1|DebugOutJA|Loop;Period;Alternative;ErgebnisVorSteuer;Umsatz"));
				var rows = lines.Where(l => l.StartsWith("WriteTableRow|S1|DebugOutJA|")).Select(l => l.Split('|')[3].Split(';'))
					.Where(r => int.TryParse(r[0], out _)).ToArray();
				Assert.Equal(Enumerable.Range(0, 20).Select(i => i.ToString()), rows.Select(r => r[0]));
				Assert.All(rows, r => Assert.Equal("5000", r[4]));
				Assert.Equal(plain[0], rows.Average(r => double.Parse(r[3], CultureInfo.InvariantCulture)), 6);
				Assert.Equal("EndSession|S1", lines.Last());
			}
			finally { Debugger.MyDebugger = installed; options.loops = loops; options.NumThreads = threads; File.Delete(log); }
		}
	}
}
