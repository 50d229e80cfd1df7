using Evdavik.Properties;

namespace Evdavik.Aggr.Tools
{
    /// <summary>Fluent setters of the "label" and "format" attributes of a property template (026 adds templates this way).</summary>
    public static class TemplateAttributeSetters
    {
        public static PropertyValueTemplate SetLabel(this PropertyValueTemplate pvt, string label)
        {
            pvt.SetAttribute(TemplateAttributes.LabelAttribute, label);
            return pvt;
        }

        public static PropertyValueTemplate SetFormat(this PropertyValueTemplate pvt, string format)
        {
            pvt.SetAttribute(TemplateAttributes.FormatAttribute, format);
            return pvt;
        }
    }
}
