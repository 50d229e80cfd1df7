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
        /// The hash is the caseless name, so it stays the same when the ID is registered later. A
        /// null obj throws.
        /// </summary>
        public int GetHashCode(IPosition obj)
        {
            if (obj.Name == null)
                return 0;
            return StringComparer.OrdinalIgnoreCase.GetHashCode(obj.Name);
        }
    }
}
