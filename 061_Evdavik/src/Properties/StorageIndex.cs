/*
 * Position of a stored property as a short index plus a section; a negative index, as in Invalid,
 * marks an unassigned position.
 */
using System;

namespace Evdavik.Properties
{
    public readonly struct StorageIndex
    {
        internal readonly short Index;
        internal readonly short Section;

        internal StorageIndex(short index, short section = 0)
        {
            Index = index;
            Section = section;
        }

        public bool IsValid => (Index >= 0);

        public static readonly StorageIndex Invalid = new StorageIndex(-1);
    }
}
