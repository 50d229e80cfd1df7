/*
 * Drives RemoteHost.exe, found next to the test assembly, through the Sender command interpreter.
 * It checks the Line records that Sender reports through AddNewLine, including a command sent
 * after the program has stopped. The last two tests start no process: they write result XML by
 * hand and read it back through ResultSerializer, once to compare saved and simulated Findings and
 * once to unpack a Base64 histogram.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml;
using Evdavik.Sim;
using RemoteControlClient;
using RemoteControlClient.SimResult;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>
	/// 057's Sender starts a program (stubs/RemoteHost: a PagedFrameWindow with NodeResolver and
	/// navigator, registered through 056's RemoteListener.Setup) with -r&lt;port&gt; and drives it
	/// over the IPC channel.
	/// </summary>
	public class RemoteControlTests
	{
		[Fact]
		public void ClientListsTheNodesOfTheProgramAndMovesItToOne()
		{
			var host = Path.Combine(Path.GetDirectoryName(typeof(RemoteControlTests).Assembly.Location), "RemoteHost.exe");
			var sender = new Sender();
			var lines = new List<Line>();
			sender.AddNewLine = lines.Add;

			// Words after the program path go to it as arguments. The listing is expected to show
			// them after the root "Risiken", followed by "Wasser" from the opened project.
			sender.NextCommand("start " + host + " Feuer Sturm");
			sender.NextCommand("open c:/projekt/Wasser.rmx");
			sender.NextCommand("iteratenodes");
			// Hagel is not among the listed nodes, so the answer to gotonode is expected to be
			// NodeNotFound.
			sender.NextCommand("gotonode Hagel");
			sender.NextCommand("stop");
			// the program has ended: nothing answers any more
			System.Threading.Thread.Sleep(1000);
			sender.NextCommand("iteratenodes");

			// Entry 0 is the open command, entries 1 to 4 are the four nodes, and entry 5 is the
			// gotonode answer with Hagel as its site.
			Assert.Equal(new[] { "open c:/projekt/Wasser.rmx", "Risiken", "Feuer", "Sturm", "Wasser", "Hagel" }, lines.Take(6).Select(l => l.Site));
			Assert.StartsWith("OK", lines[0].Message);
			Assert.All(lines.Skip(1).Take(4), l => Assert.Equal("OK", l.Message));
			Assert.Equal("NodeNotFound", lines[5].Message);
			Assert.StartsWith("Failed", lines.Last().Message);
		}

		[Fact]
		public void ClientStartsAProgramGivenWithoutArguments()
		{
			var host = Path.Combine(Path.GetDirectoryName(typeof(RemoteControlTests).Assembly.Location), "RemoteHost.exe");
			var sender = new Sender();
			var lines = new List<Line>();
			sender.AddNewLine = lines.Add;

			// Even with no arguments the root "Risiken" is listed first.
			sender.NextCommand("start " + host);
			sender.NextCommand("iteratenodes");
			sender.NextCommand("stop");

			Assert.Equal("Risiken", lines[0].Site);
			Assert.Equal("OK", lines[0].Message);
		}

		[Fact]
		public void SavedResultIsLoadedAndComparedWithASimulatedOne()
		{
			var saved = new Findings();
			// Feuer is the same on both sides, Sturm's mean differs by 1 (25 saved, 26 simulated),
			// and Wasser exists only in the simulation.
			saved.AddResult(new Result(new ResultName("Feuer", 0, 0)) { mw = 100, mabw = 10 });
			saved.AddResult(new Result(new ResultName("Sturm", 0, 0)) { mw = 25, mabw = 5 });
			var doc = new XmlDocument();
			doc.AppendChild(doc.CreateElement("Simulationsergebnisse"));
			foreach (var r in saved.results)
				r.WriteXml((XmlElement)doc.DocumentElement.AppendChild(doc.CreateElement("result")));
			var file = Path.Combine(Path.GetDirectoryName(typeof(RemoteControlTests).Assembly.Location), "remote-saved.xml");
			doc.Save(file);

			var simulated = new Findings();
			simulated.AddResult(new Result(new ResultName("Feuer", 0, 0)) { mw = 100 });
			simulated.AddResult(new Result(new ResultName("Sturm", 0, 0)) { mw = 26 });
			simulated.AddResult(new Result(new ResultName("Wasser", 0, 0)) { mw = 1 });
			// Rows are keyed by Position. The saved side is read back from the XML file, so the
			// comparison sees values that went through a write and a read.
			var rows = SimulationControl.Compare(new ResultSerializer().LoadFindings(file), simulated).ToDictionary(r => r.Position);

			Assert.Equal(0, rows["Feuer"].Icon);
			Assert.Equal(CompareResult.Different, rows["Sturm"].Flags);
			// The left side of a row exposes the saved deviation, 10 for Feuer, as mwabw.
			Assert.Equal(10, rows["Feuer"].Left.mwabw);
			Assert.Equal(CompareResult.RightOnly, rows["Wasser"].Flags);
		}

		[Fact]
		public void SavedPackedHistogramKeepsItsCounts()
		{
			var doc = new XmlDocument();
			var result = (XmlElement)doc.AppendChild(doc.CreateElement("Simulationsergebnisse")).AppendChild(doc.CreateElement("result"));
			new Result(new ResultName("Feuer", 0, 0)) { regularsamples = 4 }.WriteXml(result);
			// m="2": a record per cluster, its count in a = 1 byte, then lower, upper and center limit
			var bytes = new[] { 3, 1 }.SelectMany((a, i) => new[] { (byte)a }.Concat(new[] { i, i + 1f, i + 0.5f }.SelectMany(System.BitConverter.GetBytes))).ToArray();
			var histogram = (XmlElement)result.AppendChild(doc.CreateElement("Histogram"));
			histogram.SetAttribute("m", "2");
			var c64 = (XmlElement)histogram.AppendChild(doc.CreateElement("c64cluster"));
			c64.SetAttribute("a", "1");
			c64.InnerText = System.Convert.ToBase64String(bytes);
			var file = Path.Combine(Path.GetDirectoryName(typeof(RemoteControlTests).Assembly.Location), "remote-packed.xml");
			doc.Save(file);

			var cluster = new ResultSerializer().LoadFindings(file).results.Single().Histogram.cluster;

			Assert.Equal(new[] { 3, 1 }, cluster.Select(c => c.absolute));
			// Frequencies are counts divided by 4, which is both their sum and regularsamples: 3/4
			// = 0.75 and 1/4 = 0.25.
			Assert.Equal(new[] { 0.75, 0.25 }, cluster.Select(c => c.frequence));
			Assert.Equal(1.5f, cluster[1].center);
		}
	}
}
