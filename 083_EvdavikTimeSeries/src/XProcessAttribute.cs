/*
 * Attribute taking a name and description through EnumClassAttribute, with EnumName fixed to
 * "RFXProcess".
 */
using Evdavik.Infrastructure.Attributes;

namespace Evdavik.TimeSeries
{
	public class XProcessAttribute : EnumClassAttribute {
		public XProcessAttribute(string name, string description) : base(name, description) { }

		public override string EnumName {
			get { return "RFXProcess"; }
		}
	}
}
