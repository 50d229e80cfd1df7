/*
 * Holds one PropertyProvider as an IProviderReference and exposes it read-only through Provider.
 */
using System.Reflection.Emit;

namespace Evdavik.Properties
{
    public class PropertyReference : IProviderReference
    {
        private readonly PropertyProvider obj = null;
        public PropertyReference(PropertyProvider obj)
        {
            // The argument is stored unchecked, so null is kept.
            this.obj = obj;
        }
        public PropertyProvider Provider { get => obj; }
    }
}
