using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Algebra.Variables;
using Evdavik.Properties;
using teldarel.data;

namespace teldarel.data
{
    /// <summary>
    /// The statement templates built from the JA configuration: actual (Ist), plan, simulation
    /// and parameter template, plus read-only views of actual and plan.
    /// </summary>
    public class GlobalTemplates
    {
        /// <summary>The templates of the loaded configuration (built by TemplateLoader.run on first use).</summary>
        public static GlobalTemplates Templates
        {
            get { return s_templates ?? (s_templates = Evdavik.Aggr.TemplateLoader.Build(teldarel.MJPlanung.JAConfig.Instance)); }
            set { s_templates = value; }
        }
        static GlobalTemplates s_templates;

        public ProviderTemplate isttemplate, plantemplate, simtemplate, parametertemplate;
        public ProviderTemplate istreadonlytemplate, planreadonlytemplate;

        /// <summary>
        /// A further template by name (e.g. 042's "Holdingist"): the Ist lines plus the lines of the
        /// configuration's data section of that name (built once); its statements can be summed (Konzernabschluss).
        /// </summary>
        public ProviderTemplate this[string name]
        {
            get
            {
                if (!m_named.TryGetValue(name, out var t))
                    m_named[name] = t = Evdavik.Aggr.TemplateLoader.Template<Konzernabschluss>(name, teldarel.MJPlanung.JAConfig.Instance, "Basis", "Ist", name);
                return t;
            }
        }
        readonly Dictionary<string, ProviderTemplate> m_named = new Dictionary<string, ProviderTemplate>(StringComparer.OrdinalIgnoreCase);
    }
}

namespace Evdavik.Services
{
    public static class _GlobalTemplates
    {
        public static GlobalTemplates GlobalTemplates(this ICentralServiceProvider central) { return teldarel.data.GlobalTemplates.Templates; }
    }
}

namespace Evdavik.Aggr
{
    /// <summary>
    /// Builds the statement templates from the "Daten" sections of the JA configuration: each
    /// JAData becomes a value (data), a formula, or one of the registered functions (attribute
    /// function="Finanzrating" index="n", "FinanzratingPD", "AndereGewinnruecklagen", "MaxKreditrahmenSicherheit",
    /// "MaxKreditrahmenVerschuldung"). Basis lines go into every statement template.
    /// </summary>
    public static class TemplateLoader
    {
        public static Func<int, InitializedExternalFunction> CreateFinanzratingFunction;
        public static Func<PropertyDelegateTemplate.ExternalFunction> CreateAndereGewinnruecklagen;
        public static Func<InitializedExternalFunction> CreateMaxKreditrahmenSicherheit;
        public static Func<InitializedExternalFunction> CreateMaxKreditrahmenVerschuldung;

        /// <summary>(Re)builds GlobalTemplates.Templates from the current configuration.</summary>
        public static void run()
        {
            GlobalTemplates.Templates = Build(teldarel.MJPlanung.JAConfig.Instance);
        }

        public static GlobalTemplates Build(teldarel.data.JAConfig cfg)
        {
            // the financial rating factories are set by FinanzratingFunction's static constructor, run here if nothing used the type yet
            System.Runtime.CompilerServices.RuntimeHelpers.RunClassConstructor(typeof(teldarel.MJPlanung.FinanzratingFunction).TypeHandle);
            var g = new GlobalTemplates
            {
                isttemplate = Template<Jahresabschluss>("Ist", cfg, "Basis", "Ist"),
                plantemplate = Template<Planjahr>("Plan", cfg, "Basis", "Ist", "Plan"),
                simtemplate = Template<Jahresabschluss>("Sim", cfg, "Basis", "Ist", "Plan", "Sim"),
                parametertemplate = Template<JAParameter>("Parameter", cfg, "Parameter"),
            };
            g.istreadonlytemplate = new ReadonlyTemplate(g.isttemplate);
            g.planreadonlytemplate = new ReadonlyTemplate(g.plantemplate);
            return g;
        }

        /// <summary>A template of the lines of the given sections; a later section overrides a position of an earlier one.</summary>
        public static ProviderTemplate Template<T>(string name, teldarel.data.JAConfig cfg, params string[] sections) where T : PropertyProvider
        {
            var values = new Dictionary<string, PropertyValueTemplate>(StringComparer.OrdinalIgnoreCase);
            foreach (var s in sections)
            {
                var sec = cfg?.Daten[s];
                if (sec?.data == null) continue;
                foreach (var d in sec.data)
                {
                    var v = ValueTemplate(d);
                    d.ToTemplate(v);
                    values[d.name] = v;
                }
            }
            var t = new PropertyTemplate<T>(name);
            t.AddValues(values.Values);
            // the statement's label and closing date are read by name as members too (report headers, 032, 037, 047)
            t.AddValues(new[] { "bezeichnung", "enddate", "stichtag" }.Where(n => !values.ContainsKey(n)).Select(n => typeof(T).GetProperty(n)).Where(p => p != null).Select(p => new PropertyReadonlyPropertyTemplate(p)));
            // the extensions' additions and overwrites for this template ("Plan", "Sim", ...: 055, 003, 026, 049, 077)
            Evdavik.Central.Instance.Get(TemplateModifierSet.DefaultInstance).Apply(name, t);
            t.Initialize();
            // the functions (function="Finanzrating", ...) read their positions through this template, as a compiled template initializes them
            foreach (var f in t.GetTemplates().OfType<PropertyInitializedFunctionTemplate>()) f.InitializedFunction.Initialize(t);
            return t;
        }

        static PropertyValueTemplate ValueTemplate(teldarel.data.JAConfig.JAData d)
        {
            switch (d.attribute("function"))
            {
                case "Finanzrating":
                    int.TryParse(d.attribute("index"), out int index);
                    return new PropertyInitializedFunctionTemplate(d.name, CreateFinanzratingFunction(index));
                case "FinanzratingPD":
                    return new PropertyInitializedFunctionTemplate(d.name, new teldarel.MJPlanung.FinanzratingPDFunction());
                case "AndereGewinnruecklagen":
                    return new PropertyDelegateTemplate(d.name, CreateAndereGewinnruecklagen());
                case "MaxKreditrahmenSicherheit":
                    return new PropertyInitializedFunctionTemplate(d.name, CreateMaxKreditrahmenSicherheit());
                case "MaxKreditrahmenVerschuldung":
                    return new PropertyInitializedFunctionTemplate(d.name, CreateMaxKreditrahmenVerschuldung());
            }
            if (string.Equals(d.attribute("type"), "bool", StringComparison.OrdinalIgnoreCase))
                return new PropertyDataTemplate<bool>(d.name);
            if (!string.IsNullOrEmpty(d.formula))
                return new PropertyFormulaTemplate<double>(d.name, d.formula);
            return new PropertyDataTemplate<double>(d.name);
        }
    }
}
