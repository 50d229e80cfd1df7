/*
 * Combinable style bits: Standard plus three VWB variants, None when empty.
 */
using System;

namespace teldarel.data
{
    [Flags]
    public enum VWBStyle
    {
        None = 0,

        Standard = 1 << 0,

        VWB1 = 1 << 1,

        VWB2 = 1 << 2,

        VWB3 = 1 << 3,
    }
}
