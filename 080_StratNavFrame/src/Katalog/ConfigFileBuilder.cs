/*
 * Describes which catalog entries are expected. It is a case-insensitive map from entry name to a
 * specification that holds the element type and a cascading flag. Each specification also acts as
 * a factory that turns a raw stream into a catalog element. The default specification builds a
 * KatalogElement from its own name and type.
 */
using System;
using System.Collections.Generic;
using StratNav.Frame.Katalog;

namespace StratNav.Frame.Katalog
{
    public class DefaultKatalogElementSpecification : KatalogElementSpecification
    {
        public DefaultKatalogElementSpecification(string name, Type elementtype) 
            : base(name, elementtype)
        {
        }

        public override Evdavik.Framework.Katalog.IKatalogElement CreateElement(KatalogStream stream)
        {
            return new KatalogElement(Name, ElementType, stream);
        }
    }

    public abstract class KatalogElementSpecification
    {
        public string Name { get; }
        public Type ElementType { get; }
        /// <summary>
        /// When set, RawKatalog ignores a later file with the same key instead of letting it
        /// overload the stored stream.
        /// </summary>
        public bool PreventCascading { get; set; }

        protected KatalogElementSpecification(string name, Type elementtype)
        {
            Name = name;
            ElementType = elementtype;
        }

        public abstract Evdavik.Framework.Katalog.IKatalogElement CreateElement(KatalogStream stream);

    }

    public class KatalogSpecification : Dictionary<string, KatalogElementSpecification>
    {
        public KatalogSpecification()
            :base(StringComparer.OrdinalIgnoreCase)
        {
        }

        public void Add(KatalogElementSpecification spec)
        {
            Add(spec.Name, spec);
        }

        /// <summary>
        /// The key's ID name becomes the entry name and T becomes the element type; a name already
        /// present throws, as with any Dictionary.Add.
        /// </summary>
        public void Add<T>(Evdavik.Key<Evdavik.Cat, T> key)
        {
            var name = key.ID.Name;
            Add(name, typeof(T));
        }

        public void Add(string name, Type elementtype)
        {
            Add(name, new DefaultKatalogElementSpecification(name, elementtype));
        }

        /// <summary>
        /// Unlike the base indexer, a missing name gives null instead of throwing, and RawKatalog
        /// relies on this when it reads the flag.
        /// </summary>
        public new KatalogElementSpecification this[string key] 
        { get => TryGetValue(key, out var res) ? res : null; set => base[key] = value; }
    }
}
