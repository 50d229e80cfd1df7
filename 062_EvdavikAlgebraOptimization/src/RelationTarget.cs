/*
 * Describes one related object for RelationSection: the key used in SetOnce, the generated field's
 * name, type and access modifier, and whether CheckLock null-checks it.
 */
namespace Evdavik.Algebra.Optimization
{
    public class RelationTarget
    {
        public readonly string paramname;
        public readonly string typename;
        public readonly string key;
        public readonly bool nullable;
        private readonly string access;

        public RelationTarget(string key, string paramName, string typeName, bool nullable = true, string accessmodifier = null)
        {
            this.paramname = paramName;
            this.key = key;
            this.typename = typeName;
            this.nullable = nullable;
            this.access = accessmodifier;
        }

        /// <summary>
        /// A null modifier makes the generated field private.
        /// </summary>
        public string AccessModifier
        {
            get { return access ?? "private"; }
        }
    }
}
