/*
 * Groups double accessors so that one call scales, rounds, zero-fills or copies them all. parts
 * holds the accessors that the copy and fallback loops walk. roots holds the merged positions,
 * which UpdateMulParts resolves against Template into IMul parts, kept only when every root has
 * one. Scaling uses those IMul parts when present and otherwise walks parts. ChangeTemplate and
 * MergeItem rebuild the IMul parts, so they follow the latest template and roots.
 */
namespace Evdavik.Properties
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// Ein Multiplierobjekt das eine Menge von Properties gleichzeitig Multipliziert und auch Vergleichen kann
    /// </summary>
    public class MultiplyParticels : IMultiply, IMul
    {
        /// <summary>
        /// MergeItem uses this to decide whether an incoming accessor is already in parts.
        /// </summary>
        private static readonly IEqualityComparer<IPropertyAccessor<double>> mycomparer = IPositionComparer.Instance;

        public readonly List<IPropertyAccessor<double>> parts;

        // ruft Mul für diese Propertys auf
        private IMul[] mulparts;

        /// <summary>
        /// Duplicates are kept here, unlike in parts.
        /// </summary>
        public readonly List<IPosition> roots;

        protected IReadonlyTemplate Template;

        public readonly bool IsAdditive;
        
        public MultiplyParticels(IPosition root, IEnumerable<IPropertyAccessor<double>> parts, IReadonlyTemplate template, bool isAdditive = false)
        {
            this.parts = new List<IPropertyAccessor<double>>(parts);
            this.roots = new List<IPosition>{ root };
            this.Template = template;
            this.IsAdditive = isAdditive;
            this.UpdateMulParts();
        }
        public MultiplyParticels(IPropertyAccessor<double> item, IReadonlyTemplate template, bool isAdditive = false)
        {
            this.parts = new List<IPropertyAccessor<double>>(){item};
            this.roots = new List<IPosition>{ item };
            this.Template = template;
            this.IsAdditive = isAdditive;
            this.UpdateMulParts();
        }

        public override string ToString()
        {
            return "Multipliparticels:" + String.Join(",", this.parts.Select(x => x.Name).ToArray());
        }

        public void AddItem(IPosition root, MultiplyParticels newparts)
        {
            this.MergeItem(root, newparts.parts);
        }

        public void MergeItem(IPosition root, ICollection<IPropertyAccessor<double>> newparts)
        {
            this.roots.Add(root);
            // Except also drops duplicates within newparts, so parts stays free of repeats under
            // the comparer; roots grows above even when nothing new is added.
            this.parts.AddRange(newparts.Except(this.parts, mycomparer));
            this.UpdateMulParts();
        }

        public void ChangeTemplate(IReadonlyTemplate newTemplate)
        {
            // The same instance means parts already belong to it, so remapping and rebuilding are
            // skipped.
            if (ReferenceEquals(Template, newTemplate)) return;

            this.Template = newTemplate;
            for (int i = 0; i < this.parts.Count; i++)
                this.parts[i] = newTemplate.AccessorOf<double>(this.parts[i]);
            this.UpdateMulParts();
        }

        protected void UpdateMulParts()
        {
            var newparts = this.roots.Select(x => this.Template.AccessorOf(x) as IMul);
            // If any root lacks an IMul accessor in the template, mulparts becomes null and
            // scaling falls back to the loops over parts.
            if (newparts.Any(x => x == null))
                this.mulparts = null;
            else this.mulparts = newparts.ToArray();
        }

        public IMul GetMul()
        {
            if (this.mulparts == null)
                return null;
            // A single IMul is returned directly; with several roots, this instance fans out
            // through the explicit IMul.Mul.
            if (this.mulparts.Length == 1)
                return this.mulparts[0];
            return this;
        }

        /// <summary>
        /// Kopiert Source in das Ziel
        /// </summary>
        /// <param name="source"></param>
        /// <param name="factor"></param>
        /// <param name="dest"></param>
        public void CopyMultiply(PropertyProvider source, double factor, PropertyProvider dest)
        {
            // Parts are resolved against one template instance, so both providers and this
            // multiplier must share it; CopyMultiplyFast skips these checks. With factor 0.5, a
            // source value of 4 writes 2.
            if (!ReferenceEquals(source.Template, dest.Template))
                throw new InvalidOperationException("Template mismatch");
            if (!ReferenceEquals(this.Template, dest.Template))
                throw new InvalidOperationException("Template mismatch");

            foreach (var part in this.parts)
                dest[part] = source[part] * factor;
        }

        public void CopyMultiplyFast(PropertyProvider source, double factor, PropertyProvider dest)
        {
            foreach (var part in this.parts)
                dest[part] = source[part] * factor;
        }

        public string[] EffectedItems()
        {
            return this.parts.Select(p => p.Name).ToArray();
        }

        /// <summary>
        /// liefert den passenden Property-Accessor falls in der Gruppe vorhanden, andernfalls null.
        /// </summary>
        /// <param name="key">Schlussel</param>
        /// <returns>gefundener Accessor oder null</returns>
        public IPropertyAccessor<double> FindParticel(string key)
        {
            return this.parts.FirstOrDefault(p => p.Name == key);
        }

        /// <summary>
        /// Verändert die Properties linear.
        /// </summary>
        /// <param name="pp"> zu verändernde Properties </param>
        /// <param name="factor"> zu verändernder Wert </param>
        public void SelfMultiply(PropertyProvider pp, double factor)
        {
            if (this.mulparts != null)
            {
                this.GetMul().Mul(pp, factor);
                return;
            }
            for (int i = 0; i < this.parts.Count; i++)
                this.parts[i][pp] *= factor;
        }

        public void SelfMultiplyWithAddition(PropertyProvider pp, double factor, double addition)
        {
            for (int i = 0; i < this.parts.Count; i++)
            {
                var part = this.parts[i];
                var current = part[pp];
                // A zero value is replaced by the addition times the factor instead of staying
                // zero: with factor 2, a value of 3 becomes 6, and a value of 0 with addition 5
                // becomes 10. This path ignores mulparts.
                if(current != 0)
                    part[pp] = current * factor;
                else
                    part[pp] = addition * factor;
            }
        }
        public void SelfMultiply(PropertyProvider pp, double factor, int precision)
        {
            if (this.mulparts != null)
            {
                this.GetMul().Mul(pp, factor, precision);
                return;
            }

            // ReSharper disable once RedundantIfElseBlock
            else
            {
                for (int i = 0; i < this.parts.Count; i++)
                    this.parts[i][pp] = Math.Round(this.parts[i][pp] * factor, precision);
            }
        }


        void IMul.Mul(PropertyProvider pp, double factor)
        {
            // Reached through GetMul only with more than one root; each root's IMul scales its own
            // group.
            for (int i = 0; i < this.mulparts.Length; i++)
                this.mulparts[i].Mul(pp, factor);
        }

        void IMul.Mul(PropertyProvider pp, double factor, int precision)
        {
            for (int i = 0; i < this.mulparts.Length; i++)
                this.mulparts[i].Mul(pp, factor, precision);
        }
    }

}
