/*
 * Reads one Y property from a year through an accessor and can store it negated, so that a falling
 * column is handled as a rising one. AnalyseIncrease classifies a sampled column and, when it is
 * monotone, rewrites it so it never decreases. bFallend then tells GetValue whether to negate
 * later reads. The fixed-year variant always reads from its own year and ignores the one passed
 * in.
 */
using teldarel.data;
using Evdavik.Properties;

namespace norlebex.Risiken.Zielwert
{
    public class ZielwertFunction
    {
        public IPropertyAccessor<double> member { get; set; }
        public string yName { get; }

        public string Name => member.Name;

        public ZielwertFunction(string yname)
        {
            this.yName = yname;
            bFallend = false;
        }

        protected bool bFallend;

        public virtual double GetValue(PropertyProvider obj)
        {
            double value = member[obj];
            return bFallend ? -value : value;
        }

        public Increase AnalyseIncrease(ZArray array, int index, string XName)
        {
            bool bAllUp = true;
            bool bAllDown = true;
            // Leading NaN samples are skipped; an all-NaN column counts as flat and clears
            // bFallend.
            int start = 0;
            while (start < array.Elements.Length && double.IsNaN(array.Elements[start].Y[index])) start++; // leading NaN
            if (start == array.Elements.Length) // no values available
            {
                bFallend = false;
                return Increase.Flat;
            }

            double last = array.Elements[start].Y[index];
            bool bAllFlat = true;
            for (int i = start + 1; i < array.Elements.Length; i++) // values present
            {
                double crt = array.Elements[i].Y[index];
                if (double.IsNaN(crt)) continue; // tailing and/or skipped NaN

                if (bFallend)
                {
                    bAllDown = bAllDown && crt <= last;
                    bAllUp = bAllUp && crt >= last;
                }
                else
                {
                    // With bFallend false, bAllDown means never decreasing and bAllUp means never
                    // increasing; with bFallend true the meanings swap, since the stored values
                    // are negated.
                    bAllDown = bAllDown && crt >= last;
                    bAllUp = bAllUp && crt <= last;
                }
                bAllFlat = bAllFlat && (crt == last);
                last = crt;
            }
            if (bAllFlat)
            {
                // A flat column resets bFallend without rewriting the samples.
                bFallend = false;
                return Increase.Flat;
            }
            if (bAllDown)
            {
                if (bFallend)
                {
                    bFallend = false;
                    for (int i = 0; i < array.Elements.Length; i++) array.Elements[i].Y[index] = -array.Elements[i].Y[index];
                }
                return Increase.Raising;
            }
            if (bAllUp)
            {
                if (!bFallend)
                {
                    bFallend = true;
                    // For example, the column 5, 3, 1 with bFallend false becomes -5, -3, -1,
                    // bFallend turns true and Falling is returned.
                    for (int i = 0; i < array.Elements.Length; i++) array.Elements[i].Y[index] = -array.Elements[i].Y[index];
                }
                return Increase.Falling;
            }
            // Mixed directions leave both the column and bFallend unchanged.
            return Increase.Indeterminate;
        }
    }

    public class ZielwertFunctionFixedYear : ZielwertFunction
    {
        private readonly PropertyProvider provider;

        public ZielwertFunctionFixedYear(string yname, PropertyProvider period) : base(yname) => provider = period;

        public override double GetValue(PropertyProvider jahr)
        {
            double value = member[provider];
            return bFallend ? -value : value;
        }
    }
}
