namespace norlebex.IZ
{
	/// <summary>Settings of the internal / Baldwin rate evaluation (document member "NORLEBEX.IZ"); rates as fractions.</summary>
	public class IZData
	{
		/// <summary>Discount rate of the present value.</summary>
		public double Diskontzins = 0.08;
		/// <summary>Credit rate at which the Baldwin rate reinvests the cash flows.</summary>
		public double Habenzins = 0.03;
		/// <summary>Debit rate at which the Baldwin rate finances the investments.</summary>
		public double Sollzins = 0.06;
	}
}
