// Consolidated statements of a group (042 HoldingFrame sums the subsidiaries' actual statements
// into those of the named template "Holdingist"): the summable values of a statement that is not
// compiled with an AddFrom section; the same selection the generated AddFrom code makes
// (writable doubles, not constant, not ignored, not NoSum).
using System.Collections.Generic;
using System.Linq;
using Evdavik.Compiler;
using Evdavik.Properties;

namespace teldarel.data
{
    public class Konzernabschluss : Jahresabschluss, IAddFactorizedFrom
    {
        IEnumerable<string> Summanden => Template.GetTemplates()
            .Where(p => p != null && p.DataType == typeof(double) && p.Writeable && !AccessorAttributes.SteadyConstant(p)
                        && !AccessorAttributes.Ignore(p) && !p.GetAttribute<bool>(AccessorAttributes.NoSumAttribute))
            .Select(p => p.Name);

        void Summe(PropertyProvider source, double faktor, bool initial)
        {
            foreach (var name in Summanden)
            {
                double v = source.Template.HasTemplate(name) ? faktor * source[name] : 0;
                this[name] = initial ? v : this[name] + v;
            }
        }

        void IAddFrom.Add(PropertyProvider source) => Summe(source, 1, false);
        void IAddFrom.InitialSum(PropertyProvider source) => Summe(source, 1, true);
        void IAddFrom.ClearSum() { foreach (var name in Summanden) this[name] = 0; }
        void IAddFactorizedFrom.Add(PropertyProvider source, double _factor) => Summe(source, _factor, false);
        void IAddFactorizedFrom.InitialSum(PropertyProvider source, double _factor) => Summe(source, _factor, true);
    }
}
