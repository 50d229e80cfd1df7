/*
 * Checks two random generators: the Mersenne twister against fixed outputs for a seed, and the
 * lagged Fibonacci generator for repeating after Reset and for the ranges of its doubles and
 * integers.
 */
using System.Linq;
using Evdavik.Destiny;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>The generators the program registers with the Randomizer (RIKOProgram.InitModules).</summary>
	public class RandomGeneratorTests
	{
		[Fact]
		public void MersenneTwister_GivesTheReferenceSequence()
		{
			var g = new MT19937Generator(5489);
			// 5489 is the usual default seed of MT19937, and these three numbers are its first
			// outputs.
			Assert.Equal(new uint[] { 3499211612, 581869302, 3890346734 }, new[] { g.NextUInt(), g.NextUInt(), g.NextUInt() });
		}

		[Fact]
		public void LaggedFibonacci_RepeatsAfterReset_AndStaysInRange()
		{
			var g = new ALFGenerator(42);
			var first = Enumerable.Range(0, 200).Select(_ => g.NextDouble()).ToArray();
			Assert.True(g.Reset());
			Assert.Equal(first, Enumerable.Range(0, 200).Select(_ => g.NextDouble()));
			Assert.All(first, d => Assert.InRange(d, 0.0, 0.9999999999));
			// Next(3, 7) excludes the upper bound, so every draw lies between 3 and 6.
			Assert.All(Enumerable.Range(0, 200).Select(_ => g.Next(3, 7)), n => Assert.InRange(n, 3, 6));
		}
	}
}
