/*
 * Marks a distribution factory class with one name, passed twice to the base attribute, under the
 * enum name "Distributions".
 */
namespace Evdavik.Distribution
{
	/// <summary>
	/// Summary description for DistributionAttribute.
	/// </summary>
	public class DistributionAttribute : Evdavik.Infrastructure.Attributes.EnumClassAttribute
	{
		public DistributionAttribute(string name) : base(name,name) { }
		public override string EnumName
		{
			get { return "Distributions"; }
		}
	}
}
