using System;
using System.Collections.Generic;

namespace Evdavik.Properties
{
    public class IPositionComparer : IEqualityComparer<IPosition>
    {
        private IPositionComparer()
        {
        }

        public static readonly IEqualityComparer<IPosition> Instance = new IPositionComparer();

        /// <summary>
        /// Two null or nameless positions are equal. If only one is null or nameless, they are not
        /// equal.
        /// </summary>
        public bool Equals(IPosition x, IPosition y)
        {
            if (x == null || x.Name == null)
                return y?.Name == null;

            if (y == null || y.Name == null)
                return false;

            if (ReferenceEquals(x, y))
                return true;

            // Positions with a registered ID are compared by index only. The name comparison is
            // used only when the ID is empty.
            if (x.ID.Index != y.ID.Index)
                return false;

            // The indices are already known to match here, and a caseless name comparison decides.
            if (x.ID.IsEmpty)
                return x.Name.Equals(y.Name, StringComparison.OrdinalIgnoreCase);

            return true;
        }

        /// <summary>
        /// The hash follows Equals: caseless name when the ID is empty, index otherwise. A null obj
        /// throws.
        /// </summary>
        public int GetHashCode(IPosition obj)
        {
            if (obj.ID.IsEmpty)
                return StringComparer.OrdinalIgnoreCase.GetHashCode(obj.Name);
            return obj.ID.Index;
        }
    }
}
