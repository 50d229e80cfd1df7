/*
 * Checks the target-value finders on synthetic figures. A finder moves the change position x
 * inside a range and evaluates the figure at candidate points through GetFunctionValue. For each
 * figure and target it reports the x where the figure reaches its limit, together with the y found
 * there. LinearFigure uses its base class's trend analysis and reads the inherited bFallend flag
 * to evaluate falling figures negated. StepFigure reports no trend and is searched with the
 * discontinuous finder.
 */
using System;
using System.Linq;
using norlebex.Risiken.Zielwert;
using Xunit;

namespace StratNav.Tests
{
    /// <summary>
    /// Target-value search (032 Zielwert): how far a change position (x) may move until a target
    /// figure (y) reaches its limit, with the figure's trend taken from ZielwertFunction.
    /// </summary>
    public class ZielwertTests
    {
        /// <summary>Figure y = a*x + b; the trend analysis and the negation of falling figures are the project's.</summary>
        class LinearFigure : ZielwertFunction, IZielwertfunction
        {
            readonly double a, b;
            public LinearFigure(double a, double b) : base("EBIT") { this.a = a; this.b = b; }
            public string AenderungspositionX => "umsatzerloese";
            public void GetFunctionValue(ZElement element) => element.Y[0] = bFallend ? -(a * element.X + b) : a * element.X + b;
            public Increase[] AnalyseIncrease(ZArray array) => new[] { AnalyseIncrease(array, 0, AenderungspositionX) };
        }

        /// <summary>Figure with a jump, like a rating grade: 1 below x = 40, 3 from there on.</summary>
        class StepFigure : IZielwertfunction
        {
            public string AenderungspositionX => "umsatzerloese";
            public void GetFunctionValue(ZElement element) => element.Y[0] = element.X < 40 ? 1 : 3;
            public Increase[] AnalyseIncrease(ZArray array) => new[] { Increase.Indeterminate };
        }

        static ZPoint Search(double a, double b, double target)
        {
            // One EBIT target with a y tolerance of 0.001; the result is looked up by the same
            // name and target value.
            var factory = new ZFactory(10, new[] { new ZLimitedPosition("EBIT", target, 0) { ToleranceY = 1e-3 } });
            // Searches x starting from 50 between 0 and 100, the bounds that the out-of-range test
            // below relies on.
            var result = new FinderStetig("umsatzerloese", 50, 0, 100, factory, new LinearFigure(a, b)).Result;
            Assert.Equal("umsatzerloese", result.AenderungsPosition);
            return result["EBIT", target];
        }

        [Fact]
        public void RisingFigureReachesTargetAtX()
        {
            // 2x + 1 = 52 gives x = 25.5.
            var p = Search(2, 1, 52);
            Assert.Equal(25.5, p.X, 2);
            Assert.Equal(52, p.Y, 2);
        }

        [Fact]
        public void FallingFigureIsSearchedAsRising()
        {
            // −10x + 1000 = 400 gives x = 60. The figure falls, yet the reported y is the
            // unnegated 400.
            var p = Search(-10, 1000, 400);
            Assert.Equal(60, p.X, 2);
            Assert.Equal(400, p.Y, 2);
        }

        [Fact]
        public void FlatFigureCannotBeSteered()
        {
            // With slope 0 no x changes the figure, and the search reports +∞.
            Assert.Equal(double.PositiveInfinity, Search(0, 7, 7).X);
        }

        [Fact]
        public void TargetOutsideTheSearchRangeIsNegativeInfinity()
        {
            // 2x + 1 = 500 needs x = 249.5, beyond 100, which is reported as −∞.
            Assert.Equal(double.NegativeInfinity, Search(2, 1, 500).X);
        }

        [Fact]
        public void DiscontinuousSearchFindsTheJump()
        {
            var factory = new ZFactory(10, new[] { new ZLimitedPosition("Rating", 2, 0) { ToleranceY = 1e-3 } });
            // Target 2 falls inside the jump from 1 to 3, so no x reaches it. The finder settles
            // on the jump at 40 and reports the value 1 just below it.
            var p = new FinderUnstetig("umsatzerloese", 50, 0, 100, factory, new StepFigure()).Result["Rating", 2];
            Assert.Equal(40, p.X, 3);
            Assert.Equal(1, p.Y);
        }

        [Fact]
        public void TargetsOfOneFigureShareOneYSlot()
        {
            // Targets are grouped by figure name: both EBIT limits share slot 0 and the revenue
            // limit gets slot 1, hence two Ziele.
            var f = new ZFactory(4, new[] { new ZLimitedPosition("EBIT", 1, 0), new ZLimitedPosition("EBIT", 2, 0), new ZLimitedPosition("Umsatz", 1, 0) });
            Assert.Equal(2, f.Ziele.Length);
            Assert.Equal(new[] { 0, 0, 1 }, f.Positions.Select(p => p.ZPositionIndex).ToArray());
        }
    }
}
