/*
 * Tests the error report and the proxy settings dialog. Remoting builds an error message from the
 * machine's system data plus whatever the static callback adds, and turns it into XML bytes. The
 * proxy dialog writes its choices into the settings object it was given, and that object is then
 * stored as XML.
 */
using System.IO;
using System.Net;
using System.Xml.Serialization;
using Evdavik;
using Evdavik.Diagnostic;
using Evdavik.Diagnostic.Simple;
using Evdavik.GlobalRes;
using Xunit;

namespace StratNav.Tests
{
	public class EvdavikDiagnosticTests
	{
		/// <summary>
		/// Supplies a three-byte attachment, a file name, a user name and no proxy, so each can be
		/// found again after the XML round trip.
		/// </summary>
		class Callback : IMessageCallback
		{
			public MemoryStream GetDocumentStream() => new MemoryStream(new byte[] { 1, 2, 3 });
			public string GetFilename() => "risk.rmx";
			public IWebProxy GetProxy() => null;
			public void SetupMessage(ErrorMessage err) { err.UserName = "Anna"; }
		}

		[Fact]
		public void ErrorReportCarriesSystemInformation()
		{
			// Callback is static; the finally sets it back to null so that later tests build
			// reports without it.
			Remoting.Callback = new Callback();
			try
			{
				var err = Remoting.CreateMessage();
				// ToXml returns bytes, which are decoded as UTF-8 before the XmlSerializer reads
				// them back.
				var xml = System.Text.Encoding.UTF8.GetString(Remoting.ToXml(err));
				var back = (ErrorMessage)new XmlSerializer(typeof(ErrorMessage)).Deserialize(new StringReader(xml));

				Assert.Equal("Anna", back.UserName);
				Assert.Equal("risk.rmx", back.AttachmentFilename);
				Assert.Equal(new byte[] { 1, 2, 3 }, back.Attachment);
				Assert.Equal(System.Environment.MachineName, back.system.system.ComputerName);
				Assert.True(back.system.memory.TotalPhys > 0);
				Assert.False(string.IsNullOrEmpty(back.system.os.Fullname));
				// The text form of the system data is checked on the original message, before
				// serialisation.
				Assert.Contains("Memory", err.system.ToString());
			}
			finally { Remoting.Callback = null; }
		}

		[Fact]
		public void ErrorReportCarriesTheProcessorCount()
		{
			var err = Remoting.CreateMessage();
			Assert.True(err.system.cpu.cpucount > 0);
			// The text form must not show a zero processor count either.
			Assert.DoesNotContain("cpucount = 0", err.system.ToString());
		}

		/// <summary>
		/// Empty settings base, enough for SetSettings to have a backing store.
		/// </summary>
		class AppSettings : System.Configuration.ApplicationSettingsBase { }

		[Fact]
		public void ProxySettingsEnteredInTheDialogAreKept()
		{
			My.AddDefinition(new UserSettingsDefinition<ProxySettings>("Proxy", SettingsScope.User, new ProxySettings()));
			My.SetSettings(Central.Instance, new AppSettings());
			// The settings are read back through the central registry under the Sole.Settings key.
			var settings = Central.Instance.Get(Sole.Settings);
			using (var form = new ProxyForm())
			{
				form.Settings = settings.Get<ProxySettings>("Proxy");
				form.Show();
				form.rbManual.Checked = true;
				form.tbAddress.Text = "proxy.local";
				form.nuPort.Value = 3128;
				// Clicking OK copies the controls into the settings. The form is disposed right
				// after, so the values are read only from the settings object.
				form.btOk.PerformClick();
			}
			var kept = settings.Get<ProxySettings>("Proxy");
			var proxy = (WebProxy)kept.WebProxy;
			// Manual mode with an address and a port yields a WebProxy whose Address combines them
			// into one URI.
			Assert.Equal(new System.Uri("http://proxy.local:3128/"), proxy.Address);

			// stored as XML in the user settings
			var sw = new StringWriter();
			// The round trip through XML must keep the mode and the address.
			new XmlSerializer(typeof(ProxySettings)).Serialize(sw, kept);
			var back = (ProxySettings)new XmlSerializer(typeof(ProxySettings)).Deserialize(new StringReader(sw.ToString()));
			Assert.Equal(ProxySettings.Mode.Manual, back.ProxyMode);
			Assert.Equal("proxy.local", back.Address);
		}
	}
}
