/*
 * Copies double values between two PropertyProviders from one set of named accessors to a matching
 * set, scaling each value by a factor. The constructor pairs each source accessor with the
 * destination accessor of the same name and throws InvalidOperationException if the counts differ
 * or a name has no partner. The pairs are built once and reused for every copy. Only copies
 * between providers are supported: multiplying in place and GetMul throw NotSupportedException.
 */
using Evdavik.Algebra;
using Evdavik.Algebra.Variables.Generator;
using System;
using System.Linq;

namespace Evdavik.Properties
{
    /// <summary>
    /// Holds one source accessor together with its matching destination accessor. The pair's name
    /// is taken from the source.
    /// </summary>
    public struct CrossParticel
    {
        public readonly IPropertyAccessor<double> source;
        public readonly IPropertyAccessor<double> dest;

        public CrossParticel(IPropertyAccessor<double> source, IPropertyAccessor<double> dest)
        {
            this.source = source;
            this.dest = dest;
        }


        public string name { get { return this.source.Name; } }
    }

    public class CrossTemplateMultiply : IMultiply
    {
        protected readonly CrossParticel[] parts;
        protected readonly MultiplyParticels source;
        protected readonly MultiplyParticels dest;
        public CrossTemplateMultiply(MultiplyParticels source, MultiplyParticels dest)
        {
            this.source = source;
            this.dest = dest;
            // A name lookup alone would not notice extra destination items, so the counts are
            // compared first.
            if (source.parts.Count != dest.parts.Count)
                throw new InvalidOperationException("cross multiply mismatch");
            parts = new CrossParticel[source.parts.Count];
            int i = 0;
            foreach (var p in source.parts)
            {
                var d = dest.FindParticel(p.Name);
                if (d == null)
                    throw new InvalidOperationException("cross multiply item mismatch");
                parts[i] = new CrossParticel(p, d);
                i++;
            }
        }
        #region IMultiply Members

        public void ChangeTemplate(IReadonlyTemplate newTarget)
        {
            dest.ChangeTemplate(newTarget);
        }


        public void CopyMultiply(PropertyProvider source, double factor, PropertyProvider dest)
        {
            foreach (var p in parts)
                dest[p.dest] = source[p.source] * factor;
        }

        public void CopyMultiplyFast(PropertyProvider source, double factor, PropertyProvider dest)
        {
            // Does the same per-pair copy as CopyMultiply.
            foreach (var p in parts)
                    dest[p.dest] = source[p.source] * factor;
        }

        public string[] EffectedItems()
        {
            // Pairing is by name, so the source names listed here are also the destination names.
            return parts.Select((x) => x.name).ToArray();
        }

        public void SelfMultiply(PropertyProvider source, double factor)
        {
            throw new NotSupportedException("CrossTemplateMultiply.SelfMultiply");
        }
        IMul IMultiply.GetMul()
        {
            throw new NotSupportedException("CrossTemplateMultiply.SelfMultiply");
        }
        #endregion
    }
}
