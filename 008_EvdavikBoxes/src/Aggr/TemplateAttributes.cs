using Evdavik.Algebra.Attributes;
using Evdavik.Properties;
using Evdavik.Services;

namespace Evdavik.Aggr
{
    /// <summary>Language labels of template members ("langde", "langen", "langfr" as in the template config).</summary>
    public static class CultureAttributes
    {
        public static readonly AttrID<Prop, string> LangDeAttribute = new AttrID<Prop, string>("langde");
        public static readonly AttrID<Prop, string> LangEnAttribute = new AttrID<Prop, string>("langen");
        public static readonly AttrID<Prop, string> LangFrAttribute = new AttrID<Prop, string>("langfr");

        /// <summary>German label, else the general label.</summary>
        public static string LangDe(PropertyValueTemplate pvt) => pvt.GetAttribute(LangDeAttribute) ?? Tools.TemplateAttributes.Label(pvt);
        /// <summary>English label, else the German one.</summary>
        public static string LangEn(PropertyValueTemplate pvt) => pvt.GetAttribute(LangEnAttribute) ?? LangDe(pvt);
        /// <summary>French label, else the German one.</summary>
        public static string LangFr(PropertyValueTemplate pvt) => pvt.GetAttribute(LangFrAttribute) ?? LangDe(pvt);
        /// <summary>Number style named by the "format" attribute (currency, percent, ...); currency when none or unknown.</summary>
        public static Evdavik.Formatting.numberstyle NumberStyleFormat(PropertyValueTemplate pvt)
            => System.Enum.TryParse(pvt?.GetAttribute(Tools.TemplateAttributes.FormatAttribute), true, out Evdavik.Formatting.numberstyle ns) ? ns : Evdavik.Formatting.numberstyle.currency;
    }
}

namespace Evdavik.Aggr.Tools
{
    /// <summary>Input attributes of template members: label, value range, display format, enum type.</summary>
    public static class TemplateAttributes
    {
        public static readonly AttrID<Prop, string> LabelAttribute = new AttrID<Prop, string>("label");
        public static readonly AttrID<Prop, string> MinValueAttribute = new AttrID<Prop, string>("min");
        public static readonly AttrID<Prop, string> MaxValueAttribute = new AttrID<Prop, string>("max");
        public static readonly AttrID<Prop, string> FormatAttribute = new AttrID<Prop, string>("format");
        public static readonly AttrID<Prop, string> EnumAttribute = new AttrID<Prop, string>("enum");

        /// <summary>The "label" attribute, else the string table's text of the member's name (IZ1, IZ2); null when neither is there.</summary>
        public static string Label(PropertyValueTemplate pvt) => pvt.GetAttribute(LabelAttribute) ?? (Central.Instance?.Translator() is GlobalRes.LocalizedStrings t && t.Contains(pvt.Name) ? t[pvt.Name] : null);

        /// <summary>"false" keeps a member out of the positions offered as results/conditions (037 DispenserControl), as does a missing label
        /// (the read-only "bezeichnung", "enddate", "stichtag", IZ3); others are allowed.</summary>
        public static readonly AttrID<Prop, string> AllowResultAttribute = new AttrID<Prop, string>("allowresult");
        public static bool AllowResult(PropertyValueTemplate pvt) => pvt != null && Label(pvt) != null && !string.Equals(pvt.GetAttribute(AllowResultAttribute), "false", System.StringComparison.OrdinalIgnoreCase);

        /// <summary>"true" when higher values are better (results, equity), so quantile levels of results count from the lower end (040 FinanzratingResultsComponent, 037 CockpitResultsComponent); the JA configuration stores it as a flag.</summary>
        public static readonly AttrID<Prop, string> ReverseQuantilNiveauAttribute = new AttrID<Prop, string>("reverseniveau");
        public static bool ReverseQuantilNiveau(PropertyValueTemplate pvt) => pvt != null && string.Equals(pvt.GetAttribute<object>(ReverseQuantilNiveauAttribute.id)?.ToString(), "true", System.StringComparison.OrdinalIgnoreCase);
    }
}

namespace Evdavik
{
    public static class NumberStyleExtension
    {
        /// <summary>Number style of a position from its "format" attribute (currency, percent, unitless, ...); currency when none is set (039 input forms, 040 JAConfig).</summary>
        public static Evdavik.Formatting.numberstyle NumberStyleFormat(this Evdavik.Properties.PropertyValueTemplate pvt)
        {
            var f = pvt?.GetAttribute(Evdavik.Aggr.Tools.TemplateAttributes.FormatAttribute);
            return System.Enum.TryParse(f, true, out Evdavik.Formatting.numberstyle ns) ? ns : Evdavik.Formatting.numberstyle.currency;
        }
    }
}
