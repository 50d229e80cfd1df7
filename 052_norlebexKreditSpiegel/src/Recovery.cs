namespace norlebex.KreditSpiegel
{
	using System.Xml.Serialization;

	/// <summary>
	/// Defines the Recoveryrate in vividas.
	///	vividas enables to define either the rate in per cent or the absolute amount
	/// </summary>
	public class Recovery
	{
		/// <summary>
		/// Case of absolute recovery values.
		/// </summary>
		[XmlAttribute()]
		public double Absolute;

		/// <summary>
		/// If true, the recovery value is given as an absolute amount.
		/// If false the relative recovery rate is given as percentage in @Rate.
		/// </summary>
		[XmlAttribute()]
		public bool IsAbsolute;
		
		/// <summary>
		/// Percentage of the nominal of the credit corrected by amortization.
		/// </summary>
		[XmlText()]
		public double Rate;

		public Recovery Clone()
		{
			return (Recovery)this.MemberwiseClone();
		}

		public double RecoveryRate(double nominal)
		{
			if (IsAbsolute)
			{
				// With a zero nominal, an absolute recovery counts as a full 100% rate.
				return (nominal != 0) ? Absolute / nominal : 1.0;
			}
			return Rate;
		}

		public double RecoveryWert(double nominal)
		{
			if (IsAbsolute)
			{
				return Absolute;
			}
			// Rate is a fraction, so 0.4 on 1000 gives 400.
			return Rate * nominal;
		}
	} // Recovery
} // namespace norlebex.KreditSpiegel
