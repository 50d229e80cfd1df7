using System;


namespace Evdavik.Validation
{
	/// <summary>
	/// simple format of an domain type
	/// </summary>
	public class VFormatAttribute: Attribute
	{
	}

	/// <summary>
	/// formatyp is a currency type
	/// </summary>
	[AttributeUsage(System.AttributeTargets.Property|AttributeTargets.Field,AllowMultiple =false)]
	public class IsCurrencyAttribute: VFormatAttribute
	{
	}

	/// <summary>
	/// formattype is a procent value type
	/// </summary>
	[AttributeUsage(System.AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = false)]
	public class IsPercentAttribute:VFormatAttribute
	{

	}
	/// <summary>
	/// Das Format ist mit einer Unit notiert
	/// </summary>
	[AttributeUsage(AttributeTargets.Property|AttributeTargets.Field,AllowMultiple =false)]
	public class HasUnitAttribute:VFormatAttribute
	{
		/// <summary>
		/// the unit text value
		/// </summary>
		public string Unit { get; set; }

		/// <summary>
		/// Creation of instance containing a unit text
		/// </summary>
		/// <param name="unit">unit text</param>
		public HasUnitAttribute(string unit=null)
		{
			// Unit may stay null when no text is given.
			this.Unit = unit;
		}

	}
}
