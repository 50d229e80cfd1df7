/*
 * Checks RemoteDbg's DebugSession. Several sessions may exist at once and be disposed in any
 * order, and a session sends table commands to DebugViewer.exe, started under mono with a log file
 * as its argument. The viewer prints "ready" before the session opens. After its input is closed
 * it gets up to 10 seconds to exit, and then the log is read. Each log line names the command and
 * session S1 with '|', and the cells are joined with ';'.
 */
using System.Diagnostics;
using System.IO;
using RemoteDbg;
using Xunit;

namespace StratNav.Tests
{
    public class RemoteDbgTests
    {
        [Fact]
        public void TwoDebugSessionsCanBeOpenAtOnce()
        {
            var first = new DebugSession();
            var second = new DebugSession();
            ((System.IDisposable)second).Dispose();
            ((System.IDisposable)first).Dispose();
            ((System.IDisposable)new DebugSession()).Dispose();
        }

        [Fact]
        public void DebugSessionSendsATableToTheViewer()
        {
            string dir = Path.GetDirectoryName(typeof(RemoteDbgTests).Assembly.Location);
            string log = Path.GetTempFileName();
            var viewer = Process.Start(new ProcessStartInfo("mono", "\"" + Path.Combine(dir, "DebugViewer.exe") + "\" \"" + log + "\"")
            { UseShellExecute = false, RedirectStandardInput = true, RedirectStandardOutput = true });
            try
            {
                Assert.Equal("ready", viewer.StandardOutput.ReadLine());
                // Other tests of this process may have left their IPC channels registered.
                foreach (var channel in System.Runtime.Remoting.Channels.ChannelServices.RegisteredChannels)
                    System.Runtime.Remoting.Channels.ChannelServices.UnregisterChannel(channel);
                var session = new DebugSession();
                Assert.True(session.Open("Doc1"));
                var table = new DebugTable(session, "Risks", new[] { "Name", "Value" });
                table.WriteTableRow(new[] { "Fire", "12.5" });
                // EndSession comes before Dispose, and the log's last line must be EndSession|S1.
                session.EndSession();
                ((System.IDisposable)session).Dispose();
            }
            finally
            {
                // Runs in finally, so the viewer is also waited for when an assertion fails.
                viewer.StandardInput.Close();
                viewer.WaitForExit(10000);
            }
            var lines = File.ReadAllLines(log);
            Assert.Contains("CreateTable|S1|Risks|Name;Value", lines);
            Assert.Contains("WriteTableRow|S1|Risks|Fire;12.5", lines);
            Assert.Equal("EndSession|S1", lines[lines.Length - 1]);
        }
    }
}
