using System.Collections.Generic;
using Evdavik;
using norlebex.FinanzNav;
using norlebex.KreditSpiegel;
using norlebex.Risikofaktor;
using Xunit;

namespace StratNav.Tests
{
    /// <summary>026 norlebex.FinanzNav: the risk-factor imports from an Excel range.</summary>
    public class FinanzNavTests
    {
        static ImportKredite.ObjectImport Range(object[,] data) => new ImportKredite.ObjectImport(data, ImportKredite.ObjectImport.FromCellName("A1"));

        [Fact]
        public void RiskFactorDefinitionsAreImportedAndReplaceByID()
        {
            var fi = new Faktoreninventar();
            IKImport.ReadRFDef(fi, Range(new object[,]
            {
                { "EUR3M", "", "Sigma", 0.02 },
                { "USDKurs", "", "", null },
                { "eur3m", "", "Sigma", 0.03 },      // same id: replaces the first row
            }));

            Assert.Equal(new[] { "eur3m", "USDKurs" }, System.Array.ConvertAll(fi.__Faktoren, f => f.id));
            Assert.Equal(0.03, fi.__Faktoren[0].Parameter["Sigma"]);
        }

        class Lines : IConsole
        {
            public readonly List<string> Prompts = new List<string>();
            public void Log(string message, ConsoleCategory category) { }
            public void Prompt(string message, ConsoleCategory category) => Prompts.Add(message);
            public ConsoleResult Question(string message, ConsoleResult possibleResults, ConsoleCategory category) => ConsoleResult.Cancel;
            public void Status(StatusMessage message) { }
        }

        [Fact]
        public void CorrelationsAreImportedAndABadRowIsSkipped()
        {
            var console = new Lines();
            Central.Instance.Set(Sole.Console, (IConsole)console);
            var fi = new Faktoreninventar();
            IKImport.ReadRFKorr(fi, Range(new object[,]
            {
                { "EUR3M", "USD3M", 0.4 },
                { "EUR3M", "CHF3M", 1.5 },           // out of range: row ignored
            }));

            Assert.Equal(0.4, fi.korrelationen["EUR3M", "USD3M"]);
            Assert.False(fi.korrelationen.HasElement("EUR3M", "CHF3M"));
            Assert.StartsWith("Fehler in C2, Zeile ignoriert", Assert.Single(console.Prompts));
        }
    }
}
