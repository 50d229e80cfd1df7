using System;
using norlebex.UWert;
using Xunit;

namespace StratNav.Tests
{
    /// <summary>084 norlebex.UWert: discounting and the risk measures of the company valuation.</summary>
    public class UWertTests
    {
        [Fact]
        public void ConstantDiscountCompoundsOverTheYears()
        {
            var d = new DiskontConstant(1.1);
            d.StepTo(0);
            Assert.Equal(100, d.Diskont(110), 9);
            d.StepTo(1);
            Assert.Equal(100, d.Diskont(121), 9);
            // a jump computes the factor directly: year 3 is 1.1^4
            d.StepTo(3);
            Assert.Equal(Math.Pow(1.1, 4), d.CurrentDiskontFaktor(1), 9);
            Assert.Equal(0.1, d.EinzelDiskontFaktor(1, 3), 9);
        }

        [Fact]
        public void NegativePaymentsAreDiscountedWithTheCorrectedRate()
        {
            // 8 % for positive payments; negative ones at 1 + 2 * 5 % - 8 % = 1.02
            var d = new DiskontConstant1Neg(0.08, 0.05);
            d.StepTo(0);
            d.StepTo(1);
            Assert.Equal(100, d.Diskont(108 * 1.08), 9);
            Assert.Equal(-100, d.Diskont(-102 * 1.02), 9);
            Assert.Equal(0.02, d.EinzelDiskontFaktor(-1, 1), 9);
            // going back starts again at year 0
            d.StepTo(0);
            Assert.Equal(1.08, d.CurrentDiskontFaktor(1), 9);
        }

        [Fact]
        public void RiskMeasuresOfANormalDistribution()
        {
            Assert.IsType<RisikomassVaR>(Risikomass.CreateRisikomass(RisikomassTyp.none));
            // VaR at 5 %: the negative 5 % quantile, 1.645 standard deviations below a zero mean
            Assert.Equal(1.6449, Risikomass.CreateRisikomass(RisikomassTyp.var).Normal(0.05, 0, 1), 3);
            // CVaR: the mean of the tail, phi(1.645) / 5 %
            Assert.Equal(2.0627, Risikomass.CreateRisikomass(RisikomassTyp.cvar).Normal(0.05, 0, 1), 3);
            Assert.Equal(-3, Risikomass.CreateRisikomass(RisikomassTyp.cvar).Normal(0.05, 3, 0), 9);
            var sd = Risikomass.CreateRisikomass(RisikomassTyp.stdabw);
            Assert.False(sd.MitNiveau());
            Assert.Equal(7, sd.Normal(0.05, 3, 7), 9);
        }
    }
}
