/*
 * Attribute taking a name and description through EnumClassAttribute, with EnumName fixed to
 * "RFYProcess".
 */
using Evdavik.Infrastructure.Attributes;

namespace Evdavik.TimeSeries
{
    public class YProcessAttribute : EnumClassAttribute {
    public YProcessAttribute(string name, string description) : base(name, description) { }

    public override string EnumName {
      get { return "RFYProcess"; }
    }
  }
}
