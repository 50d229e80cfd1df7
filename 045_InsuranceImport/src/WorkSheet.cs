/*
 * Immutable worksheet identity compared by name, so two instances with the same Name are equal and
 * hash alike wherever sheets are matched by value.
 */
using System;
namespace InsuranceImport
{
    public sealed class WorkSheet : IEquatable<WorkSheet>
    {
        public WorkSheet(string name)
        {
            // A null name is rejected here, which Equals, GetHashCode and ToString rely on.
            if (name == null)
            {
                throw new ArgumentNullException(nameof(name));
            }

            Name = name;
        }

        public string Name { get; }

        /// <inheritdoc />
        public bool Equals(WorkSheet other)
        {
            if (other == null)
            {
                return false;
            }

            if (ReferenceEquals(this, other))
            {
                return true;
            }

            // string.Equals is ordinal and case-sensitive, so "Sheet1" and "sheet1" are different
            // sheets.
            return string.Equals(Name, other.Name);
        }

        /// <inheritdoc />
        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            if (ReferenceEquals(this, obj))
            {
                return true;
            }

            // Requires an exact type match before the typed comparison.
            if (obj.GetType() != GetType())
            {
                return false;
            }

            return Equals((WorkSheet)obj);
        }

        /// <inheritdoc />
        public override int GetHashCode()
        {
            return Name.GetHashCode();
        }

        /// <inheritdoc />
        public override string ToString()
        {
            return Name;
        }
    }
}
