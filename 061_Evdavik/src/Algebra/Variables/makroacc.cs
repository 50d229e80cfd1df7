/*
 * Attributes read when object members are exposed to expressions. One hides a member, one renames
 * it, one narrows its read and write access, and one marks it constant.
 */
using System;

namespace Evdavik.Algebra.Variables
{
    [AttributeUsage(AttributeTargets.Method | AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = false)]
    public class MakroIgnoreAttribute : Attribute
    {
        public MakroIgnoreAttribute()
        { }
    }

    [AttributeUsage(AttributeTargets.Method | AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = false)]
    public class MakroConstantAttribute : Attribute
    {
        public MakroConstantAttribute()
        { }
    }

    [AttributeUsage(AttributeTargets.Method | AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = false)]
    public class MakroRenameAttribute : Attribute
    {
        /// <summary>
        /// Becomes the member's exposed name, and the previous name moves to internalname.
        /// </summary>
        public string name;
        public MakroRenameAttribute(string name)
        {
            this.name = name;
        }
    }

    [AttributeUsage(AttributeTargets.Method | AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = false)]
    public class MakroAccessAttribute : Attribute
    {
        // ReSharper disable once InconsistentNaming
        public bool read, write;

        public MakroAccessAttribute(bool read, bool write = false)
        {
            this.read = read; this.write = write;
        }

    }
}
