/*
 * Reuses the meta-normal setup but gives an empty description, an empty formula and NaN as the
 * mean.
 */
using System.ComponentModel;
using System.Xml.Serialization;

using teldarel.common;

using Evdavik;
using Evdavik.Framework;
using Evdavik.Algebra;

 namespace Evdavik.Distribution
{
	public class VerteilungMetaLogNormal : VerteilungMetaNormal
	{
		public override string Description(currency currency)
		{
			return string.Empty;
		}
		public override string HtmlFormula()
		{
			return string.Empty;
		}
		public override double Erwartungswert()
		{
			return double.NaN;
		}
	}
}
