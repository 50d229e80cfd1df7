/*
 * Chooses and builds the result targets that collect per-loop values of a simulation. The boolean
 * Produce picks a condition item or custom targets. The double Produce uses result flags and
 * options to pick among fixed-size buffers, growing buffers, mean-only items and shortened
 * quantile items. The third Produce inspects an initial sample to pick compact discrete or
 * near-constant items. Loop-wise results register a variable in a shared buffer-row definition,
 * and reading BufRowDefinition closes the factory so every later Produce call throws; all targets
 * must therefore be produced before the definition is taken.
 */
using System;
using System.Linq;
using Evdavik.Algebra;
using Evdavik.Filters;

namespace Evdavik.DropZone
{
    public class TargetFactory : ITargetFactory
    {
        #region Members 

        private readonly IFinalRequestedNiveaus m_niveaus;
        private readonly int m_loops;
        private readonly SimOptions m_options;
        private readonly BufRowDefinition m_def;
        protected readonly NiveauCache nc;

        /// <summary>
        /// Set by the BufRowDefinition getter and never cleared.
        /// </summary>
        private bool m_closed=false;

        #endregion 
        # region Konstruktor
        
        public TargetFactory(IFinalRequestedNiveaus niveaus, int loops, SimOptions options)
        {
            m_loops = loops;
            m_options = options;
            m_niveaus = niveaus ?? throw new ArgumentNullException("niveaus"); 
            m_def = new BufRowDefinition();
            // One niveau cache serves all items; each item gets the reversed or unreversed form
            // its field requests.
            nc = new NiveauCache(niveaus.Niveaus(), false);
        }
            
        # endregion

        #region ing. Public Properties

        # region IBufRowDefinition Members

        public IBufRowDefinition BufRowDefinition
        {
            get
            {
                // Closing on read keeps later Produce calls from adding variables to a definition
                // that has already been handed out.
                m_closed = true;
                return m_def;
            }
        }

        # endregion

        protected void ClosedCheck()
        {
            if (m_closed) throw new InvalidOperationException("TargetFactory Cannot Produce any more, after BufRowDefinition has been returned");
        }

        # region ITargetFactory Members 

        public virtual IResultItem Produce(IResultDefinition<bool> def)
        {
            ClosedCheck();
            var f = def.Field as ConditionField;
            // Custom targets take precedence over the aborted-value choice below.
            if (f.customTarget?.Count > 0)
            {
                // A single custom target is returned as is; several that share one name are
                // combined into one TargetList.
                if (f.customTarget.Count == 1) return f.customTarget[0];
                // targets of other results (077: "<condition>2", "PD2" next to the condition's own
                // item) are chained pairwise (first, (second, ...)), as TargetList wants one name
                else if (f.customTarget.Any(t => !t.ResultName.Equals(f.customTarget[0].ResultName)))
                    return f.customTarget.Take(f.customTarget.Count - 1).Reverse().Aggregate(f.customTarget[f.customTarget.Count - 1], (rest, t) => new TargetList2<bool>(new[] { t, rest }));
                else return TargetList<bool>.Create(f.customTarget.ToArray());
            }
            else if (f.AbortedValue)
            {
                return new ConditionItemTrueAborted(f.ResultName, m_loops);
            }
            else
            {
                // ConditionItemFalseAborted counts aborted runs as false.
                return new ConditionItemFalseAborted(f.ResultName, m_loops);
            }
        }


        public virtual IResultItem Produce(IResultDefinition<double> def)
        {
            ClosedCheck();


            var name = def.Field.ResultName;
            ResultField f = def.Field as ResultField;

            // Flags are checked in a fixed order: FixedLoops wins over Full, and both win over the
            // mean-only and quantile shortcuts.
            if (f.Results.HasFlag(ResultType.FixedLoops))
            {
                return FixedItem(def);
            }

            if (f.Results.HasFlag(ResultType.Full))
            {
                return FullItem(def);
            }

            // Only mean and standard deviation are needed, so no values are buffered.
            if (f.NurMittelwertStdAbw)
            {
                if (f.ExcludeAborted)
                {
                    return new MeanItemExcludeAborted(name);
                }
                return new MeanItem(name, f.AbortedValue);
            }
            else if ((m_options & SimOptions.MedianQuantilShortened) > SimOptions.None && f.NurMittelwertStdAbwQuantil && m_niveaus.MinRegular >= 0.8)
            {
                // This shortcut applies only when the option is set, the field asks for mean,
                // deviation and quantiles only, and MinRegular is at least 0.8. E.g. m_loops 1000
                // and MinRegular 0.95 give floor(999 * 0.95) = 949, which is passed to the
                // upper-end item, or 1000 - 949 = 51 to the lower-end item when ReverseNiveau is
                // set.
                var loops = (int)Math.Floor((m_loops - 1) * m_niveaus.MinRegular);
                if (f.ReverseNiveau)
                {
                    if (f.ExcludeAborted) return TargetList<double>.Create(new ConditionalMean(name), new QuantilLowerEndItemExcludeAborted(name, f.AbortedValue, m_loops, m_loops - loops));
                    else return TargetList<double>.Create(new ConditionalMean(name), new QuantilLowerEndItem(name, f.AbortedValue, m_loops, m_loops - loops));
                }
                else
                {
                    if (f.ExcludeAborted) return TargetList<double>.Create(new ConditionalMean(name), new QuantilUpperEndItemExcludeAborted(name, f.AbortedValue, m_loops, loops));
                    else return TargetList<double>.Create(new ConditionalMean(name), new QuantilUpperEndItem(name, f.AbortedValue, m_loops, loops));
                }
            }
            else
            {
                // Everything else buffers all values.
                return FullItem(def);
            }

        }

        /// <summary>
        /// Fixed-loop variant: values go into arrays sized to m_loops, each paired with a
        /// ConditionalMean in a TargetList.
        /// </summary>
        protected IResultItem FixedItem(IResultDefinition<double> def)
        {
            ResultField f = (ResultField)def.Field;
            var name = f.ResultName;

            if (f.Results.HasFlag(ResultType.FullLoopwise))
            {
                // Loop-wise collection cannot leave out aborted values, so that combination is
                // rejected.
                if (f.ExcludeAborted) throw new NotSupportedException("Volle Datenerhebung mit Fixen Loops, aber auslassen von Werten nicht sinnvoll");

                // Registers the result as a variable of the shared buffer row; the returned index
                // is passed to LoopBufferedItem.
                int t = m_def.AddVariable(name);
                return TargetList<double>.Create(new ConditionalMean(name), new LoopBufferedItem(name, t, f.AbortedValue, f.Results));
            }

            var nc_inner = f.ReverseNiveau ? nc.GetReversed() : nc.GetUnreversed();

            // HalfPrec selects float storage.
            if (f.Results.HasFlag(ResultType.HalfPrec)) return TargetList<double>.Create(new ConditionalMean(name), new FullSingleBufferedFixedItem(name, f.AbortedValue, m_loops, f.Results, nc_inner));
            else
                return TargetList<double>.Create(new ConditionalMean(name), new FullBufferedFixedItem(name, f.AbortedValue, m_loops, f.Results, nc_inner));
        }

        /// <summary>
        /// Growing-buffer variant; unlike FixedItem, the loop-wise case returns LoopBufferedItem
        /// alone, without a ConditionalMean.
        /// </summary>
        protected IResultItem FullItem(IResultDefinition<double> def)
        {
            ResultField f = (ResultField)def.Field;
            var name = f.ResultName;


            if (f.Results.HasFlag(ResultType.FullLoopwise))
            {
                if (f.ExcludeAborted) throw new NotSupportedException("Volle Datenerhebung mit Fixen Loops, aber auslassen von Werten nicht sinnvoll");

                int t = m_def.AddVariable(name);
                return new LoopBufferedItem(name, t, f.AbortedValue, f.Results);
            }

            var nc_inner = f.ReverseNiveau ? nc.GetReversed() : nc.GetUnreversed();

            // HalfPrec again selects a float-based item; otherwise a list of doubles grows from an
            // initial capacity of m_loops.
            if (f.Results.HasFlag(ResultType.HalfPrec)) return TargetList<double>.Create(new ConditionalMean(name), new FullSingleBufferedDynamicItem(name, f.AbortedValue, m_loops, f.Results, nc_inner));
            return TargetList<double>.Create(new ConditionalMean(name), new FullBufferedDynamicItem(name, f.AbortedValue, m_loops, f.Results, nc_inner));
        }


        /// <summary>
        /// Picks targets by analysing an initial sample; DiscreteAnalysis sorts initial if it is
        /// not already sorted and fills dict with each repeated value and its count.
        /// </summary>
        public IValueTarget<double>[] Produce(BufVector initial, ResultField r)
        {
            ClosedCheck();

            var dict = new System.Collections.Generic.Dictionary<double, int>();
            DiscreteFullItem.DiscreteAnalysis(initial, out int SingleValues, dict);
            // The compact items are used when QualityCheck is off and fewer than 90% of the
            // sample's values occur only once; e.g. 100 values with 40 singles qualify, while 95
            // singles do not.
            if (!r.Results.HasFlag(ResultType.QualityCheck) && SingleValues < 0.9 * initial.data.Length)
            {
                var nc_inner = r.ReverseNiveau ? nc.GetReversed() : nc.GetUnreversed();
                // Exactly one repeated value becomes the constant of an AlmostConstantItem, which
                // is seeded with its count and with the single values, if any, so the sample's
                // values count in the result.
                if (dict.Count == 1)
                {
                    return new []
                    {
                        SingleValues == 0? new AlmostConstantItem(r.ResultName, r.Results, nc_inner, dict.Keys.First(), dict.Values.First())
                      : new AlmostConstantItem(r.ResultName, r.Results, nc_inner, dict.Keys.First(), dict.Values.First(), DiscreteFullItem.SingleValues(initial))
                    };
                }

                // Several repeated values go into a DiscreteFullItem that starts with the sample's
                // counts and single values. dict is passed on as a reference, and the item keeps
                // raising its counts.
                return new []
                {
                    SingleValues == 0? new DiscreteFullItem(r.ResultName, r.Results, nc_inner, dict)
                  : new DiscreteFullItem(r.ResultName, r.Results, nc_inner, dict, DiscreteFullItem.SingleValues(initial))
                };
            }


            // Otherwise a fat-tail histogram and quantile estimators at fixed niveaus are
            // returned; the quantile estimators share one BufVector loaded with the sample and one
            // EstimationParam.
            var param = new EstimationParam();
            var v = new BufVector(initial.data.Length);
            v.SetData(initial.data); 
            return new IValueTarget<double>[]
            {
                new HistogramFatTail (r.ResultName, 100, initial.data),
                new QuantilSingleNiveau(r.ResultName, 0.95,v, param),
                new QuantilSingleNiveau(r.ResultName, 0.99, v, param),
                new QuantilSingleNiveau(r.ResultName, 0.05, v, param),
                new QuantilSingleNiveau(r.ResultName, 0.01, v, param),
                new QuantilSingleNiveauList(r.ResultName, new double[]{ 0.01, 0.05, 0.25, 0.5, 0.75, 0.99, 0.95 },v,param)
            };
        }
        
        # endregion
        #endregion
    }
}
