/*
 * Samples the destiny distributions many times, or from a fixed seed, and checks means, variances
 * and single draws against values worked out by hand. The sampling tests use tolerances of a few
 * percent of the expected value, since the Poisson samplers are built here without a seed.
 */
using System;
using System.Linq;
using Evdavik.Destiny;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>Distributions and loss distributions of the destiny (013) as the Monte-Carlo simulation draws them.</summary>
	public class DestinyDistributionTests
	{
		[Fact]
		public void PoissonWithLargeLambdaDrawsAroundLambda()
		{
			var poisson = new PoissonRandom(100);
			var x = Enumerable.Range(0, 5000).Select(_ => (double)poisson.Next()).ToArray();
			// The standard error of the mean is √(100 / 5000) ≈ 0.14, so the range 98 to 102
			// leaves a wide margin.
			Assert.InRange(x.Average(), 98.0, 102.0);
		}

		[Fact]
		public void DiscreteUniformDrawsStayInsideTheValues()
		{
			// A draw at the upper end, 1.0, must stay inside the values. It gives 2.0 for the
			// count form with 3 values, and 3.0, the last listed value, for the list form.
			Assert.Equal(2.0, new SchadensverteilungDiskretGleichverteilt(3).Draw(1.0));
			Assert.Equal(3.0, new SchadensverteilungDiskretGleichverteiltDouble(new[] { 1.0, 2.0, 3.0 }).Draw(1.0));
		}

		[Fact]
		public void PoissonLossDrawsAroundItsExpectation()
		{
			var poisson = new SchadensverteilungPoisson(3);
			Assert.InRange(Enumerable.Range(0, 20000).Average(_ => poisson.Draw()), 2.9, 3.1);
		}

		[Fact]
		public void PoissonOccurrenceBelowOneDrawsItsShareOfTheLoss()
		{
			var occurrence = new SchadensverteilungEintrittPoisson(new SchadensverteilungDiskretGleichverteiltDouble(new[] { 5.0, 5.0 }), 0.3);
			// The expected loss is 0.3 occurrences times a loss of 5, which is 1.5, checked to
			// within ±0.1.
			Assert.InRange(Enumerable.Range(0, 20000).Average(_ => occurrence.Draw()), 1.4, 1.6);
		}

		[Fact]
		public void SymmetricPertIsBeta33()
		{
			// Minimum 0, mode 0.5, maximum 1 and weight 4 give shape parameters of 1 + 4 · 0.5 = 3
			// on both sides.
			var pert = new PERTDistribution(0, 0.5, 1, 4, new XorShift128Generator(3));
			var x = Enumerable.Range(0, 20000).Select(_ => pert.Draw()).ToArray();
			// Beta(3, 3) on [0, 1]: mean 0.5, variance 9 / (36 * 7)
			Assert.InRange(x.Average(), 0.49, 0.51);
			Assert.InRange(x.Select(v => (v - 0.5) * (v - 0.5)).Average(), 0.95 * 9 / 252.0, 1.05 * 9 / 252.0);
		}

		[Fact]
		public void BetaDrawsRepeatWithTheSameSeed()
		{
			var first = new BetaDistribution(2, 5, new XorShift128Generator(5));
			var second = new BetaDistribution(2, 5, new XorShift128Generator(5));
			// Two generators seeded alike must give the same first ten draws.
			Assert.Equal(Enumerable.Range(0, 10).Select(_ => first.Draw()).ToArray(), Enumerable.Range(0, 10).Select(_ => second.Draw()).ToArray());
		}

		[Fact]
		public void TriangleWithNegativeMinimumAndRestWidensBelowTheMinimum()
		{
			// Create returns the base type; the cast shows that it fits a triangle here.
			var t = (TriangularDistribution)TriangularDistribution.Create(-10, 0, 10, 0.1);
			Assert.True(t.Minimum < -10, "fitted minimum " + t.Minimum);
			Assert.True(t.Maximum > 10, "fitted maximum " + t.Maximum);
		}

		[Fact]
		public void NormalTailsAndPointMass()
		{
			double p = 1 - 1e-16;
			// The quantile must stay symmetric even 1e-16 from the edge, to nine places.
			Assert.Equal(-norm.qnorm(1 - p), norm.qnorm(p), 9);
			// Sigma 0 is a point mass at 5, whose distribution function is 1 at 5.
			Assert.Equal(1.0, norm.pnorm(5, 5, 0));
		}

		[Fact]
		public void NormalAllocationTurnsAStandardNormalSlotIntoItsLevel()
		{
			var a = new NormalAllocation(new NormalDistribution { Mu = 2, Sigma = 3 }, 2, 3) { Index = new Evdavik.Int<Dispenser>(0) };
			// The flags ask for a modifying allocation that reads a standard normal and writes a
			// uniform value.
			var skill = a.GetAllocationSkill(AllocationType.Modifying | AllocationType.InputNormal | AllocationType.OutputUniform, null);
			var slot = new OneSlot { Value = 0 };
			skill.allocation(slot);
			// The slot's value passes through the standard normal distribution function: Φ(0) =
			// 0.5 and Φ(1) ≈ 0.8413, with Mu 2 and Sigma 3 playing no part.
			Assert.Equal(0.5, slot.Value, 9);
			slot.Value = 1;
			skill.allocation(slot);
			Assert.Equal(0.841344746, slot.Value, 6);
		}

		/// <summary>
		/// A dispensation holding one value that every indexer reads and writes, whatever period or
		/// index is given; period 0 is current.
		/// </summary>
		private sealed class OneSlot : IDispensation
		{
			public double Value;
			public int Period => 0;
			public int Thread => 0;
			public int PosPeriods => 1;
			public int NegPeriods => 0;
			public double this[Evdavik.Int<Dispenser> index] { get => Value; set => Value = value; }
			public double this[int period, Evdavik.Int<Dispenser> index] { get => Value; set => Value = value; }
			public IPoll Poll(int period) => null;
			public IPoll CurrentPoll => null;
		}

		[Fact]
		public void DiscreteStepFindsASectionStartingAtTheEndOfABucket()
		{
			var steps = new SchadensverteilungDiskret(new[] {
				new SchadensverteilungDiskret.Section(0, 1.0),
				new SchadensverteilungDiskret.Section(2013265912.0 / int.MaxValue, 2.0) });
			// An index just above the second section's start, which is given as a share of
			// int.MaxValue, must land in that section and give 2.0.
			Assert.Equal(2.0, steps.FindSection(2013265915));
		}
	}
}
