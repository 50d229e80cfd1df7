using System;
using System.Xml.Serialization;
using Evdavik.DropZone;
using Evdavik.Framework.Snapshot;

namespace Evdavik.Sim {
    /// <summary>
    /// A competence on the empty thread level with <see cref="Period">dynamic period</see> and <see cref="Alternative">dynamic alternative</see> information.
    /// </summary>
    [Serializable]
    public struct ResultName : IEquatable<ResultName>, IComparable<ResultName>, IResultName, ICompetence
    {
        /// <summary>
        /// Gets or sets the name of the competence.
        /// </summary>
        [XmlAttribute]
        public string? Name { get; set; }
        /// <summary>
        /// Gets or sets the dynamic period index of the competence.
        /// </summary>
        [XmlAttribute("period")]
        public int Period { get; set; }
        /// <summary>
        /// Gets or sets the dynamic alternative index of the competence.
        /// </summary>
        [XmlAttribute("alternative")]
        public int Alternative { get; set; }

        /// <summary>
        /// Always -1.
        /// </summary>
        [XmlIgnore]
        int ICompetence.thread => -1;
        int ICompetence.Thread => -1;
        int ICompetence.period => Period;
        int ICompetence.alternative => Alternative;

        /// <summary>
        /// Initialized to <see cref="MonthlyTimeSpan.Empty"/>.
        /// </summary>
        [XmlIgnore]
        public MonthlyTimeSpan Periodicty { get; set; }

        /// <summary>
        /// Initializes a new ResultName.
        /// </summary>
        /// <param name="Name">The name of the competence.</param>
        /// <param name="period">The dynamic period index of the competence.</param>
        /// <param name="alternative">The dynamic alternative index of the competence.</param>
        public ResultName(string? Name, int period, int alternative)
        {
            this.Name = Name;
            Period = period;
            Alternative = alternative;
            // Periodicty takes no part in equality, ordering or XML storage.
            Periodicty = MonthlyTimeSpan.Empty;
        }

        /// <summary>
        /// Gets the old name of the competence.
        /// </summary>
        public string? OldName => Period == 0 && Alternative == 0 ? Name : string.Format("{0}_{1}_{2}", Name, Period, Alternative);

        #region equals
        /// <summary>
        /// Determines whether two resultnames are equals.
        /// </summary>
        /// <param name="obj">The object to compare to.</param>
        /// <returns>True if equals.</returns>
        public override bool Equals(object? obj)
        {
            // Null, or a boxed value of any other type, is never equal.
            if ( obj is ResultName other )
                return Equals(other);
            return false;
        }
        /// <summary>
        /// Gets a persudo-unique id.
        /// </summary>
        /// <returns>The hashcode.</returns>
        public override int GetHashCode() => Name != null ? StringComparer.OrdinalIgnoreCase.GetHashCode(Name) : ( Period | ( Alternative << 8 ) );

        /// <summary>
        /// Determines whether two resultnames are equals.
        /// </summary>
        /// <param name="other">The object to compare to.</param>
        /// <returns>True if equals.</returns>
        public bool Equals(ResultName other)
        {
            // Ordinal case-insensitive match, so ("Cost", 2, 1) equals ("COST", 2, 1). Two null
            // names with the same indices are also equal.
            return Period == other.Period && Alternative == other.Alternative && string.Equals(Name, other.Name, StringComparison.OrdinalIgnoreCase);
        }
        #endregion
        /// <summary>
        /// A human-readable text.
        /// </summary>
        /// <returns>The string describing this object.</returns>
        public override string ToString()
        {
            // For example, ("Cost", 2, 1) gives "Cost; Period:2; Alt:1".
            return string.Format("{0}; Period:{1}; Alt:{2}", Name, Period, Alternative);
        }

        /// <summary>
        /// Compares <paramref name="other"/> to the current object.
        /// </summary>
        /// <param name="other">The other object.</param>
        /// <returns>-1 if this object is less than the <paramref name="other"/>.
        /// 0 if this object is equal to the <paramref name="other"/>.
        /// 1 if this object is greater than the <paramref name="other"/>.</returns>
        public int CompareTo(ResultName other)
        {
            // Names are compared first, ignoring case as Equals does, so items sort by name and
            // then by period and alternative. A null Name sorts before any non-null name.
            var c = string.Compare(Name, other.Name, StringComparison.OrdinalIgnoreCase);
            if ( c == 0 )
            {
                // Period only breaks ties between names that match ignoring case, and alternative
                // only breaks ties within the same period. For example, ("Cost", 1, 5) sorts
                // before ("COST", 2, 0).
                c = Period.CompareTo(other.Period);
                if ( c == 0 )
                    c = Alternative.CompareTo(other.Alternative);
            }
            return c;
        }
    }
}
