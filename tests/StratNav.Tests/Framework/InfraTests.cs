/*
 * Drives the application infrastructure through its public entry points. It loads an AppSetup from
 * XML that loads this test assembly as a module, so the attributes on InfraTestsPlugin fill the
 * node and report catalogues and the switch sets its Level. It also serves defined settings
 * through Sole.Settings, looks up localized strings under two missing-key modes, and runs a class
 * validator with two per-member rules. Console and settings registrations go into the shared
 * Central.Instance.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using Evdavik;
using Evdavik.AppComposition.Markup;
using Evdavik.Documents;
using Evdavik.GlobalRes;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Intern;
using Evdavik.Validation;
using Xunit;

namespace StratNav.Tests
{
	[Node("InfraTests.Node", "Test node")]
	[Report("InfraTests.Report", "Test report")]
	public class InfraTestsPlugin
	{
		/// <summary>
		/// The setup XML names this property as a switch, so LoadAppSetup sets it from 1 to 7.
		/// Being static, the change lasts for the rest of the test run.
		/// </summary>
		[ExternalSwitch("Level of the test plug-in")]
		public static int Level { get; set; } = 1;
	}

	public class InfraTests
	{
		/// <summary>
		/// Records logged and prompted messages and answers every question with Cancel, so no run
		/// waits for input.
		/// </summary>
		class RecordingConsole : IConsole
		{
			public readonly List<string> Lines = new List<string>();
			public void Log(string message, ConsoleCategory category) => Lines.Add(message);
			public void Prompt(string message, ConsoleCategory category) => Lines.Add(message);
			public ConsoleResult Question(string message, ConsoleResult possibleResults, ConsoleCategory category) => ConsoleResult.Cancel;
			public void Status(StatusMessage message) { }
		}

		const string Setup =
			"<AppSetup>" +
			"<Switches><AppSwitch><MemberName>Level</MemberName><MemberValue>7</MemberValue>" +
			"<AssemblyName>StratNav.Tests</AssemblyName><ClassName>StratNav.Tests.InfraTestsPlugin</ClassName></AppSwitch></Switches>" +
			"<Modules><AppModule assemblyname=\"StratNav.Tests\" /></Modules>" +
			"</AppSetup>";

		[Fact]
		public void LoadAppSetup_LoadsModulesAppliesSwitchesAndFillsCatalogues()
		{
			var console = new RecordingConsole();
			// The consoles and the switch converter are registered before LoadAppSetup runs.
			Central.Instance.Set(Sole.Console, (IConsole)console);
			Central.Instance.Set(Sole.LocaleConsole, (IConsole)console);
			Central.Instance.SetInformation(new StandaloneServiceInformation<ISwitchConverter>(Switch.SwitchConverter, () => new SwitchConverter()));
			var setup = (AppSetup)new XmlSerializer(typeof(AppSetup)).Deserialize(new StringReader(Setup));

			NavBase.Program.LoadAppSetup(setup);

			var loaded = Central.Instance.Get(AppSetup.LoadedModules);
			// The node catalogue is looked up by the lowercased name "infratests.node", while the
			// report catalogue takes the name as it was declared.
			Assert.Equal(typeof(InfraTestsPlugin), loaded.GetKatalog("Node")["infratests.node"].type);
			Assert.Equal("Test report", loaded.ReportKatalog["InfraTests.Report"].Description);
			Assert.Equal(7, InfraTestsPlugin.Level);
		}

		class AppSettings : System.Configuration.ApplicationSettingsBase { }

		[Fact]
		public void SettingsRegister_ServesDefinedSettingsThroughSoleSettings()
		{
			// A user-scope definition with the default "none" is added before the settings object
			// is attached.
			My.AddDefinition(new UserSettingsDefinition<string>("InfraTests.Name", SettingsScope.User, "none"));
			My.SetSettings(Central.Instance, new AppSettings());
			var settings = Central.Instance.Get(Sole.Settings);

			Assert.Equal("none", settings.Get<string>("InfraTests.Name"));
			// The unknown name has no value until Set stores 2.5 under it, and Get<double> then
			// returns that value.
			Assert.False(settings.HasValue("InfraTests.Unknown"));
			settings.Set("InfraTests.Unknown", 2.5);
			Assert.Equal(2.5, settings.Get<double>("InfraTests.Unknown"));
		}

		[Fact]
		public void LocalizedStrings_MissingKeyFollowsMode()
		{
			var table = (LocalizedStrings)new XmlSerializer(typeof(LocalizedStrings)).Deserialize(
				new StringReader("<LocalizedStrings><String key=\"Ok\">Gut</String></LocalizedStrings>"));

			// The key is "Ok" but "OK" finds it, so the lookup ignores case.
			Assert.Equal("Gut", table["OK"]);
			// By default a missing key throws; in Custom mode MissingKeyAction builds the text
			// instead, so "Other" gives "?Other".
			Assert.Throws<KeyNotFoundException>(() => table["Other"]);
			table.MissingKey = LocalizedStrings.MissingKeyMode.Custom;
			table.MissingKeyAction = key => "?" + key;
			Assert.Equal("?Other", table["Other"]);
		}

		class Sample
		{
			public double Price { get; set; }
			public double Amount { get; set; }
		}

		/// <summary>
		/// Casts the value to double and reports SingleValue for negatives and OK otherwise.
		/// </summary>
		class NotNegative : IValueValidator
		{
			public ValidationFail Validate(object source) =>
				new ValidationFail { State = (double)source < 0 ? ValidationState.SingleValue : ValidationState.OK };
		}

		[Fact]
		public void ClassValidator_ReportsTheFailingRule()
		{
			var validator = new ClassValidator();
			validator.AddRule(new SingleValueRule("Price", new NotNegative()));
			validator.AddRule(new SingleValueRule("Amount", new NotNegative()));

			var result = validator.Validate(new Sample { Price = 3, Amount = -1 });

			// Price 3 passes and Amount -1 fails, so exactly one fail is reported, and it names
			// Amount.
			Assert.Equal("Amount", Assert.Single(result.Fails).MemberItem);
			// A default Sample has 0 in both members, which is not negative, so nothing fails.
			Assert.Empty(validator.Validate(new Sample()).Fails);
		}
	}
}
