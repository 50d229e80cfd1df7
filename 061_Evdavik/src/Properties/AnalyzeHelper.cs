/*
 * Builds a readable trace of one PropertyProvider value and, recursively, of the values it depends
 * on. The public DebugValue collects lines into a list and joins them with newlines. The private
 * overload writes one line per item, adds any formula found in the source template or the accessor
 * template, and then descends into each dependency with three more spaces of indent. Dependencies
 * in the group "Vorjahr" are read from the provider's Previous instance when the provider
 * implements IPreviousProvider.
 */
using Evdavik.Algebra.Variables;
using Evdavik.Collections;
using Evdavik.Compiler;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.Properties
{
    public static class AnalyzeHelper
    {
        public static string DebugValue(this PropertyProvider pp, string inspect)
        {
            var list = new List<string>();
            DebugValue(pp, inspect, list, string.Empty);
            return string.Join("\n", list);
        }
        static void DebugValue(this PropertyProvider pp, string inspect, List<string> list, string indent)
        {
            var val = pp[inspect];
            // The value uses the "#,##0.##" pattern, so 1234.567 prints as "1,234.57" under an
            // English culture and whole numbers show no decimals.
            string st = indent + inspect + " = " + val.ToString("#,##0.##");

            var template = pp.Template.SourceTemplate.GetTemplate(inspect) as PropertyFormulaTemplate;
            if (template != null)
                st = st + "     " + template.formula;

            var atemplate = pp.Template.GetTemplate(inspect) as PropertyAccessorTemplate;
            if (atemplate != null)
            {
                var formula = atemplate.Formula;
                if (!string.IsNullOrEmpty(formula))
                    st = st + "=>  " + formula;
            }

            list.Add(st);


            // Dependencies are followed only for nonzero values, so an item that evaluates to 0
            // ends its branch of the trace.
            if (val != 0)
            {
                var depend = pp.Template.GetTemplate(inspect).DependsFrom();

                if (depend != null && depend.Length > 0)
                {
                    foreach (var k in depend)
                    {
                        // A null group is a plain dependency and is traced recursively. "Vorjahr"
                        // gets a single line with the previous value, and any other group is
                        // skipped.
                        if (k.Group == null)
                            DebugValue(pp, k.Item, list, indent + "   ");
                        else if (k.Group == "Vorjahr")
                            if (pp is IPreviousProvider ppprop)
                            {
                                var ppvor = ppprop.Previous;
                                if (ppvor != null)
                                    list.Add(indent + k.Item + "[-1] = " + ppvor.GetValue<double>(k.Item).ToString("#,##0.##"));
                                else
                                    list.Add(indent + k.Item + "[-1] = does not exist");
                            }
                    }
                }
            }
        }
    }
}
