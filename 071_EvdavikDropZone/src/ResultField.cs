/*
 * Describes the outputs a computation should produce. ConditionField does this for boolean results
 * and ResultField for double results, and each exposes its name, aborted value and custom targets
 * through IResultField<T>. ResultField keeps the statistics it requests as flags in Results, and
 * its bool properties are views that set or clear single bits of that value. Merge folds a second
 * descriptor for the same name into this one. Clone makes shallow copies: ConditionField's copy
 * gets its own target list, while ResultField's copy shares its target array and CustomNiveaus
 * with the original.
 */
using System;
using System.Diagnostics;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;

namespace Evdavik.DropZone
{
    [DebuggerDisplay("ConditionField {ResultName.Name}")]
    public class ConditionField : IResultField<bool>
    {
        public IResultName ResultName { get; set; }
        public bool AbortedValue { get; set; }

        public List<IValueTarget<bool>> customTarget { get; private set; }
        IEnumerable<IValueTarget<bool>> IResultField<bool>.CustomTargets => customTarget;

        /// <summary>
        /// The list is created on the first target, so until then customTarget and CustomTargets
        /// are null.
        /// </summary>
        public void AddTarget(IValueTarget<bool> target)
        {
            if (customTarget == null) customTarget = new List<IValueTarget<bool>>();
            customTarget.Add(target);
        }

        public ConditionField Clone()
        {
            // MemberwiseClone would leave both objects on one list; the copy below means adding
            // targets to the clone leaves the original unchanged, though the target objects
            // themselves stay shared.
            var clone = (ConditionField)MemberwiseClone();
            if (customTarget != null)
            {
                clone.customTarget = new List<IValueTarget<bool>>();
                foreach (var cT in this.customTarget)
                    clone.AddTarget(cT);
            }
            return clone;
        }
    }
    [DebuggerDisplay("ResultField {ResultName}")]
    public class ResultField : IResultField<double>
    {
        /// <summary>
        /// Kept out of XML serialization; only the other public members are written.
        /// </summary>
        [XmlIgnore]
        public IResultName ResultName { get; set; }
        public double AbortedValue { get; set; }
        public ResultType Results { get; set; }

        public int NumHistogramCluster { get; set; }
        public double[] CustomNiveaus { get; private set; }

        [XmlIgnore]
        public IValueTarget<double>[] customTarget { get; private set; }
        IEnumerable<IValueTarget<double>> IResultField<double>.CustomTargets => customTarget;

        public double FatTailLoadWarning;

        /// <summary>
        /// Defaults request standard deviation and quantiles, with 100 histogram clusters and a
        /// warning level of 0.001.
        /// </summary>
        public ResultField()
        {
            Results = ResultType.StdAbw | ResultType.Quantile;
            NumHistogramCluster = 100;
            FatTailLoadWarning = 0.001;
        }

        public ResultField(IResultName name)
            : this()
        {
            ResultName = name;
        }

        /// <summary>
        /// This constructor does not chain to this(), so it repeats the cluster and warning
        /// defaults itself but takes Results from the caller.
        /// </summary>
        public ResultField(IResultName name, ResultType results)
        {
            ResultName = name;
            Results = results;
            NumHistogramCluster = 100;
            FatTailLoadWarning = 0.001;
        }

        public ResultField Clone()
        {
            // Shallow copy: the clone shares the customTarget array and the CustomNiveaus array
            // with this field.
            return (ResultField)MemberwiseClone();
        }

        public override string ToString()
        {
            return string.Format("ResultField {0} {1}", ResultName, Results);
        }

        public bool ReverseNiveau
        {
            get
            {
                // ReverseNiveau and ExcludeAborted are option bits in the same Results value as
                // the requested statistics.
                return (Results & ResultType.ReverseNiveau) != 0;
            }
            set
            {
                if (value)
                    Results |= ResultType.ReverseNiveau;
                else
                    Results &= ~(ResultType.ReverseNiveau);
            }
        }

        public bool ExcludeAborted
        {
            get
            {
                return (Results & ResultType.ExcludeAborted) != 0;
            }
            set
            {
                if (value)
                    Results |= ResultType.ExcludeAborted;
                else
                    Results &= ~(ResultType.ExcludeAborted);
            }
        }

        public bool MitVerteilung
        {
            get
            {
                return (Results & ResultType.Histogram) != 0;
            }
            set
            {
                if (value)
                    Results |= ResultType.Histogram;
                else
                    Results &= ~(ResultType.Histogram);
            }
        }

        public bool MitSchiefe
        {
            get
            {
                return (Results & ResultType.Schiefe) != 0;
            }
            set
            {
                if (value)
                    Results |= ResultType.Schiefe;
                else
                    Results &= ~(ResultType.Schiefe);
            }
        }

        public bool MitMittelwert
        {
            get
            {
                // The getter tests whether all ResultMask bits are clear, while the setter sets or
                // clears the Mittelwert bit, so the two work on different bits.
                return (Results & ResultType.ResultMask) == 0;
            }
            set
            {
                if (value)
                    Results |= ResultType.Mittelwert;
                else
                    Results &= ~(ResultType.Mittelwert);
            }
        }

        public bool NurMittelwertStdAbw
        {
            get
            {
                // This compares only the bits under ResultMask; the defaults StdAbw | Quantile
                // make this false and NurMittelwertStdAbwQuantil true.
                return (Results & ResultType.ResultMask) == ResultType.StdAbw;
            }
        }

        public bool NurMittelwertStdAbwQuantil
        {
            get
            {
                return (Results & ResultType.ResultMask) == (ResultType.StdAbw | ResultType.Quantile);
            }
        }

        [XmlIgnore]
        public bool MitQuantilen
        {
            get
            {
                return (Results & ResultType.Quantile) != 0;
            }
            set
            {
                if (value)
                    Results |= ResultType.Quantile;
                else
                    Results &= ~(ResultType.Quantile);
            }
        }

        public void Merge(ResultField field)
        {
            // Both fields must share the same AbortedValue; a null field or a mismatch throws
            // ArgumentException before anything changes.
            if (field == null) throw new System.ArgumentException($"Merging {ResultName?.ToString() ?? "[]"} without Field to Merge");
            if (AbortedValue != field.AbortedValue)
                throw new System.ArgumentException($"Merging {ResultName?.ToString() ?? "[]"} with different aborted values");

            // OR-ing the flags means the merged field requests every statistic and option that
            // either field requested.
            Results |= field.Results;

            // When both fields have niveaus, their union goes through RequestedNiveaus; for
            // example {0.5, 0.9} with {0.9, 0.99} passes 0.5, 0.9 and 0.99. When only the other
            // field has them, its array reference is taken over. NumHistogramCluster,
            // FatTailLoadWarning and the targets are left as they are.
            if (CustomNiveaus != null)
            {
                if (field.CustomNiveaus != null)
                    CustomNiveaus = new RequestedNiveaus(CustomNiveaus.Union(field.CustomNiveaus)).All;
            }
            else CustomNiveaus = field.CustomNiveaus;
        }
    }
}
