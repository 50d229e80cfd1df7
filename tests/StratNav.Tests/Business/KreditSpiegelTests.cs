using System;
using System.Linq;
using norlebex.Divers;
using norlebex.KreditSpiegel;
using norlebex.Risikofaktor;
using Xunit;

namespace StratNav.Tests
{
    /// <summary>052 norlebex.KreditSpiegel: credits computed over their phases, overdraft lines, instruments, hedges.</summary>
    public class KreditSpiegelTests
    {
        static readonly DateTime Start = new DateTime(2020, 1, 1);

        static Interval Jahr(int year) => new Interval(new DateTime(year, 1, 1), new DateTime(year, 12, 31), true);

        static BaseKredit Kredit(double nominal, params KreditPhase[] phasen) =>
            new BaseKredit { nominal = nominal, anfang = Start, kalender = "30/360", Phasen = phasen };

        [Fact]
        public void AnnuityCreditIsRepaidWithConstantInstalments()
        {
            var k = Kredit(100000, new PhaseAnnuitaet { TotalLength = new DaySpan(5, 0, 0), Zinssatz = new ZinsDefinition(0.05) });
            var ph = k.Kreditphasen;

            Assert.Equal(new DateTime(2024, 12, 31), ph.ende);
            Assert.Equal(100000, ph.Restschuld(Start.AddDays(-1), null), 6);
            Assert.Equal(0, ph.Restschuld(ph.ende, null), 4);
            Assert.Equal(5000, ph.Zinsaufwand(Jahr(2020), null), 4);          // 5% on the full nominal in year 1
            Assert.Equal(ph.Rate(Jahr(2020), null), ph.Rate(Jahr(2024), null), 4); // annuity: same instalment every year
            Assert.Equal(100000, Enumerable.Range(2020, 5).Sum(y => ph.Tilgung(Jahr(y), null)), 4);
        }

        [Fact]
        public void BondKeepsItsDebtUntilTheFinalRepayment()
        {
            var k = Kredit(250000, new PhaseAnleihe { TotalLength = new DaySpan(3, 0, 0), Zinssatz = new ZinsDefinition(0.06) },
                                   new PhaseSchluss { Schlusstilgung = 250000, Final = true });
            var ph = k.Kreditphasen;

            Assert.Equal(new DateTime(2022, 12, 31), ph.ende);
            Assert.Equal(250000, ph.Restschuld(new DateTime(2022, 6, 30), null), 6);
            Assert.Equal(0, ph.Tilgung(Jahr(2021), null), 6);                  // interest only until the end
            Assert.Equal(250000, ph.Tilgung(Jahr(2022), null), 6);             // repaid in full on the last day
            Assert.Equal(0, ph.Restschuld(new DateTime(2023, 1, 2), null), 6);
        }

        [Fact]
        public void RepaymentSuspensionMovesTheEndOfTheCredit()
        {
            var k = Kredit(60000, new PhaseAnnuitaet { TotalLength = new DaySpan(3, 0, 0), Zinssatz = new ZinsDefinition(0.04) });
            var aussetzung = new Tilgungsaussetzung { AnfangWirkung = new DateTime(2021, 1, 1), Span = new DaySpan(1, 0, 0) };

            var neu = aussetzung.ModifyKredit(k.Kreditphasen, null);

            Assert.Equal(new DateTime(2023, 12, 31), neu.ende);
            Assert.Equal(0, neu.Tilgung(Jahr(2021), null), 6);                  // no repayment in the suspended year
            Assert.Equal(neu.Restschuld(new DateTime(2020, 12, 31), null), neu.Restschuld(new DateTime(2021, 12, 31), null), 6);
            Assert.Equal(0, neu.Restschuld(neu.ende, null), 4);
        }

        static TDispo Linie(string name, double limit, double zins, double uezins)
        {
            var d = new Dispo(name, new ZinsDefinition(zins), limit, new ZinsDefinition(uezins), "EUR", name, false, 0, new Recovery()).ToTDispo(0, null);
            d.UpdateLimitEUR(0);
            return d;
        }

        [Fact]
        public void OverdraftUseFillsTheCheapestLineFirst()
        {
            var billig = Linie("A", 100000, 0.04, 0.10);
            var teuer = Linie("B", 50000, 0.06, 0.12);

            double zins = new DispoSplitterZins(150000).SplitDispos(new[] { billig, teuer }, 120000, 0);

            Assert.Equal(100000, billig.LastInanspruchnahmeEUR, 6);
            Assert.Equal(20000, teuer.LastInanspruchnahmeEUR, 6);
            Assert.Equal(100000 * 0.04 + 20000 * 0.06, zins, 6);
        }

        [Fact]
        public void OverdraftAboveAllLimitsIsSpreadEvenlyAtTheOverdraftRate()
        {
            var a = Linie("A", 100000, 0.04, 0.10);
            var b = Linie("B", 50000, 0.06, 0.12);

            double zins = new DispoSplitterZins(150000).SplitUeberziehung(new[] { a, b }, 20000, 0);

            Assert.Equal(110000, a.LastInanspruchnahmeEUR, 6);
            Assert.Equal(60000, b.LastInanspruchnahmeEUR, 6);
            Assert.Equal(100000 * 0.04 + 10000 * 0.10 + 50000 * 0.06 + 10000 * 0.12, zins, 6);
        }

        [Fact]
        public void ImportReadsACreditRowOfTheExcelTable()
        {
            var data = new object[,]
            {
                { "Darlehen A", "Annuität", "x", 250000.0, new DateTime(2021, 3, 31).ToOADate(), "quartalsweise" },
            };
            var row = new ImportKredite.ObjectImport(data, ImportKredite.ObjectImport.FromCellName("A3"));

            Assert.True(row.NextLine());
            Assert.Equal("Darlehen A", row.String(0));
            Assert.True(row.Bool(2, "x"));
            Assert.Equal(250000, row.Double(3));
            Assert.Equal(new DateTime(2021, 3, 31), row.Date(4));
            Assert.Equal(3, ImportKredite.CreateZahlungsweise(row.String(5)));
            Assert.Equal(1, ImportKredite.CreateZahlungsweise("unbekannt"));     // unknown text: monthly
            Assert.False(row.NextLine());
        }

        [Fact]
        public void DeleteButtonImageIsInTheResources()
        {
            var bmp = norlebex.KreditSpiegel.Properties.Resources.ButtonDelete;
            Assert.Equal(16, bmp.Width);
            Assert.Equal(16, bmp.Height);
        }

        [Fact]
        public void CurrencyHedgeResults()
        {
            var put = new norlebex.Risikofaktor.Waehrungsabsicherung("Put", WAType.PutLong, 2, 1.10, "EUR", "USD");
            put.SetBetrag(1, 1000);
            put.SetPreis(1, 20);
            var future = new norlebex.Risikofaktor.Waehrungsabsicherung("Future", WAType.FutureLong, 2, 1.10, "EUR", "USD");
            future.SetBetrag(1, 1000);

            Assert.Equal(1000 * 0.10 - 20, put.Ergebnis(1, 1.00), 6);   // in the money: inner value less price
            Assert.Equal(-20, put.Ergebnis(1, 1.20), 6);                // out of the money: only the price
            Assert.Equal(1000 * 0.10, future.Ergebnis(1, 1.20), 6);
            Assert.Equal(0, put.Ergebnis(0, 1.00), 6);                  // nothing hedged in period 0
        }
    }
}
