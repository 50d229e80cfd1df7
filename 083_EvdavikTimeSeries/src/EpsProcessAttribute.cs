/*
 * Attribute taking a name and description through EnumClassAttribute, with EnumName fixed to
 * "RFEpsProcess".
 */
using Evdavik.Infrastructure.Attributes;

namespace Evdavik.TimeSeries
{
    public class EpsProcessAttribute : EnumClassAttribute {
    public EpsProcessAttribute(string name, string description) : base(name, description) { }

    public override string EnumName {
      get { return "RFEpsProcess"; }
    }
  }
}
