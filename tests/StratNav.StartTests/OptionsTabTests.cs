using System;
using System.Linq;
using System.Windows.Forms;
using Evdavik.Services;
using Xunit;

namespace StratNav.Tests
{
	public partial class StratNavCommandTests
	{
		/// <summary>Extras, Einstellungen: the options dialog's tab with this text selected, or null when it has none (the dialog is then cancelled).</summary>
		internal static TabPage Tab(Form f, string text)
		{
			var page = ProgramHost.All(f).OfType<TabPage>().FirstOrDefault(t => t.Text == text);
			if (page == null) { f.DialogResult = DialogResult.Cancel; return null; }
			((TabControl)page.Parent).SelectedTab = page;
			Application.DoEvents();
			return page;
		}

		/// <summary>Extras, Einstellungen, tab "Allgemein": "Leere Zeilen ausblenden" ticked and confirmed with OK is the program's option,
		/// and the tab shows it ticked when opened again.</summary>
		[Fact]
		public void GeneralTab_KeepsWhatTheUserTicks() => F.Run(typeof(StratNavCommandTests), nameof(GeneralTab_));
		static void GeneralTab_()
		{
			var shown = new bool?[2];
			for (var i = 0; i < 2; i++)
			{
				P.Answer(f =>
				{
					var box = Tab(f, "Allgemein") == null ? null : ProgramHost.All(f).OfType<CheckBox>().Single(b => b.Name == "noemptylines");
					if ((shown[i] = box?.Checked) == null) return true;
					box.Checked = i == 0;
					return ProgramHost.Press(f, "OK");
				});
				Assert.Empty(P.Command("EditOptions"));
				Assert.Equal(i == 0, Evdavik.Aggr.GeneralOptions.CurrentInstance.noemptylines);
			}
			Assert.Equal(new bool?[] { false, true }, shown);
		}

		/// <summary>Tab "Unternehmensbewertung": a letter in S0 is refused and OK leaves the stored weighting of the tax rate as it was.</summary>
		[Fact]
		public void UWertTab_ARefusedEntryKeepsTheValue() => F.Run(typeof(StratNavCommandTests), nameof(UWertRefused_));
		static void UWertRefused_()
		{
			NewDocument();
			P.Answer(f =>
			{
				var box = ProgramHost.All(Tab(f, "Unternehmensbewertung")).OfType<Evdavik.BaseCtrl.PercentBox>().Single(b => b.Name == "S0");
				box.Text = "abc";
				f.ValidateChildren();
				return ProgramHost.Press(f, "OK");
			});
			Assert.Empty(P.Command("EditOptions"));
			Assert.Equal(1, P.Ui(() => new norlebex.UWert.UWDocument(Doc).UWParameter.steuersatz0));
		}

		/// <summary>Tab "Risikobemessung": "x" in Diversifikationsfaktor is refused and OK leaves the stored factor as it was.</summary>
		[Fact]
		public void RisikobemessungTab_ARefusedEntryKeepsTheValue() => F.Run(typeof(StratNavCommandTests), nameof(RisikobemessungRefused_));
		static void RisikobemessungRefused_()
		{
			NewDocument();
			var before = P.Ui(() => new norlebex.UWert.UWDocument(Doc).UWParameter.Diversifikationsfaktor);
			P.Answer(f =>
			{
				var box = ProgramHost.All(Tab(f, "Risikobemessung")).OfType<Evdavik.BaseCtrl.DoubleBox>().Single(b => b.Name == "alpha1");
				box.Text = "x";
				f.ValidateChildren();
				return ProgramHost.Press(f, "OK");
			});
			Assert.Empty(P.Command("EditOptions"));
			Assert.Equal(before, P.Ui(() => new norlebex.UWert.UWDocument(Doc).UWParameter.Diversifikationsfaktor));
		}
	}

	/// <summary>The second configuration's options dialog (StratNav2.dat).</summary>
	[Collection("Program2")]
	public class OptionsTabTests2
	{
		readonly ProgramFixture2 F;
		public OptionsTabTests2(ProgramFixture2 f) { F = f; }
		static ProgramHost P => ProgramHost.Current;

		/// <summary>Tab "Jahresabschluss": "Immaterielle Vermögensgegenstände im Finanzrating bereinigen" ticked and confirmed with OK is the document's parameter.</summary>
		[Fact]
		public void JahresabschlussTab_KeepsItsParameter() => F.Run(typeof(OptionsTabTests2), nameof(Jahresabschluss_));
		static void Jahresabschluss_()
		{
			P.Command("FileNew");
			P.Answer(f =>
			{
				var page = StratNavCommandTests.Tab(f, "Jahresabschluss");
				if (page == null) return true;
				ProgramHost.All(page).OfType<CheckBox>().Single().Checked = true;
				return ProgramHost.Press(f, "OK");
			});
			Assert.Empty(P.Command("EditOptions"));
			Assert.True(P.Ui(() => NavBase.Program.CurrentDocument.JAParameter().get_ItemObject<bool>("BereinigungIMM")));
		}
	}
}
