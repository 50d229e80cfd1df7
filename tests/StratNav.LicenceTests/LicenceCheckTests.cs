using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Threading;
using Xunit;

namespace StratNav.LicenceTests
{
	/// <summary>
	/// The program as the README runs it: the licence stand-in (stubs/LicenseServer, refuses every licence)
	/// and StratNav.exe under Mono on the test's X display. The licensing client's dialogs are answered as
	/// a user does, with mouse and keys through xdotool (click positions from the activation dialog's layout;
	/// after the refusal message the dialog takes no keys under Mono, so it is cancelled with the mouse).
	/// </summary>
	public class LicenceCheckTests
	{
		[Fact]
		public void Main_asks_the_licence_server_is_refused_and_ends()
		{
			var bin = Path.GetDirectoryName(typeof(LicenceCheckTests).Assembly.Location);
			var url = $"http://localhost:{FreePort()}/";
			var dir = Path.Combine(Path.GetTempPath(), "StratNav.LicenceTests." + Guid.NewGuid().ToString("N"));
			var home = Path.Combine(dir, "home");
			Directory.CreateDirectory(home);
			// the built program and its configuration; its StratNav.exe.config names this test's stand-in
			File.Copy(Path.Combine(bin, "StratNav.exe"), Path.Combine(dir, "StratNav.exe"));
			File.Copy(Path.Combine(bin, "StratNav.dat"), Path.Combine(dir, "StratNav.dat"));
			File.WriteAllText(Path.Combine(dir, "StratNav.exe.config"),
				File.ReadAllText(Path.Combine(bin, "StratNav.exe.config")).Replace("http://localhost:8765/", url));
			var requests = new List<string>();
			Process server = Mono(Path.Combine(bin, "LicenseServer.exe"), url, bin, requests), program = null;
			try
			{
				Until(() => Seen(requests, "Licence server stand-in"), "the licence stand-in to listen");
				// a HOME of its own (no licence or settings stored); the other assemblies from the build output
				program = Mono(Path.Combine(dir, "StratNav.exe"), "-cStratNav.dat", dir, new List<string>(), ("HOME", home), ("MONO_PATH", bin));
				// no licence stored: the activation dialog asks for one; the user activates (the stand-in refuses any key)
				var dialog = Window("Strategie-Navigator Lizenzaktivierung");
				Assert.True(Seen(requests, "HEAD /api/Status -> 200"));
				// "Lizenz aktivieren" (clicked again if the dialog did not take input yet); the stand-in is asked and
				// refuses; the dialog shows the refusal, the user confirms it
				var refusal = "";
				for (int i = 0; i < 6 && refusal == ""; i++)
				{
					Xdo($"windowraise {dialog} mousemove --window {dialog} 260 164 click 1");
					for (var end = DateTime.Now.AddSeconds(10); refusal == "" && DateTime.Now < end; Thread.Sleep(200))
						refusal = Xdo("search --name \"^Aktivierungsfehler$\"").Split('\n')[0];
				}
				Assert.NotEqual("", refusal);
				Assert.True(Seen(requests, "POST /api/activation -> 200"));
				Xdo($"key --window {refusal} Return");
				Until(() => Xdo("search --name \"^Aktivierungsfehler$\"") == "", "the refusal message to close");
				Xdo($"windowraise {dialog} mousemove --window {dialog} 395 164 click 1");   // "Abbrechen"
				// without a licence Main ends after the check; a main window would keep the process running
				Assert.True(program.WaitForExit(30000), "StratNav.exe still runs after the licence was refused");
				Assert.Equal(0, program.ExitCode);
			}
			finally
			{
				foreach (var p in new[] { program, server })
					if (p != null && !p.HasExited) p.Kill();
				try { Directory.Delete(dir, true); } catch (IOException) { }
			}
		}

		static int FreePort()
		{
			var listener = new TcpListener(IPAddress.Loopback, 0);
			listener.Start();
			var port = ((IPEndPoint)listener.LocalEndpoint).Port;
			listener.Stop();
			return port;
		}

		static Process Mono(string exe, string args, string dir, List<string> output, params (string, string)[] env)
		{
			var info = new ProcessStartInfo("mono", $"\"{exe}\" {args}") { WorkingDirectory = dir, UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true };
			foreach (var (name, value) in env) info.EnvironmentVariables[name] = value;
			var p = new Process { StartInfo = info };
			p.OutputDataReceived += (s, e) => { if (e.Data != null) lock (output) output.Add(e.Data); };
			p.ErrorDataReceived += (s, e) => { if (e.Data != null) lock (output) output.Add(e.Data); };
			p.Start();
			p.BeginOutputReadLine();
			p.BeginErrorReadLine();
			return p;
		}

		static bool Seen(List<string> output, string text) { lock (output) return output.Any(l => l.Contains(text)); }

		static void Until(Func<bool> done, string what)
		{
			for (var end = DateTime.Now.AddSeconds(60); !done(); Thread.Sleep(200))
				if (DateTime.Now > end) throw new TimeoutException("waited in vain for " + what);
		}

		/// <summary>The window with this title, once it is there.</summary>
		static string Window(string title)
		{
			string id = null;
			Until(() => (id = Xdo($"search --name \"^{title}$\"").Split('\n')[0]) != "", "the window " + title);
			return id;
		}

		static string Xdo(string args)
		{
			using (var p = Process.Start(new ProcessStartInfo("xdotool", args) { UseShellExecute = false, RedirectStandardOutput = true, RedirectStandardError = true }))
			{
				var output = p.StandardOutput.ReadToEnd();
				p.WaitForExit();
				return output.Trim();
			}
		}
	}
}
