using norlebex.IZ;
using Xunit;

namespace StratNav.Tests
{
	/// <summary>035 Interner Zins: internal rate of return of a project's cash flows.</summary>
	public class IZTests
	{
		[Fact]
		public void InternalRateMakesThePresentValueZero()
		{
			// 100 invested at the start (first quarter), 55 and 60.5 back at the end of years 1 and 2: IRR 10 %
			double[] fcf = { 55, 60.5 }, inv = new double[8];
			inv[0] = 100;
			double iz = InternerZinsfuss.ComputeQuartal(fcf, inv, -0.999999, 0.5);
			Assert.Equal(0.10, iz, 6);
			Assert.Equal(0, InternerZinsfuss.Barwert(fcf, inv, iz, 0.25), 6);
		}
	}
}
