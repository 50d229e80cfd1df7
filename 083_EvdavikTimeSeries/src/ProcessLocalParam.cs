/*
 * Base for per-run process state that draws its own sample.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using Evdavik.Destiny;
using Evdavik.Matrix;

namespace Evdavik.TimeSeries
{
    public abstract class ProcessLocalParam
    {
        public abstract void DrawSample(IDispensation disp);

        protected IList<IDoubleSampler> Sample(string name, RFProcessArg arg, IDispensation disp)
        {
            // The array is indexed from -NegPeriods, so periods can be used directly as indices.
            var vec = IndexOffsetArray<IDoubleSampler>.Create(-disp.NegPeriods, disp.NegPeriods + disp.PosPeriods);
            var register = arg.RandomIndex[name];
            for (int i = -disp.NegPeriods; i < disp.PosPeriods; i++)
            {
                var ds = disp.Poll(i).RandomSample[register];
                // Each period's sampler is looked up at the register recorded under name; anything
                // that is not a double sampler throws.
                if (!(ds is IDoubleSampler))
                    throw new InvalidOperationException();
                vec[i] = ds as IDoubleSampler;
            }

            return vec;
        }
    }
}
