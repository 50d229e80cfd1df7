/*
 * Stores loaded catalog elements by name and hands out their deserialized objects on request,
 * leaving the loading to each element.
 */
using Evdavik;
using Evdavik.Algebra.Collections;
using Evdavik.Framework.Katalog;

using System.Collections.Generic;

namespace StratNav.Frame.Katalog
{
    public class Katalog : IKatalog, IReadOnlyCatalog
    {
        protected BunchOfThingsAuto<Cat, IKatalogElement> m_katalog = new BunchOfThingsAuto<Cat, IKatalogElement>();

        public void AddRange(IEnumerable<IKatalogElement> elements)
        {
            // Assigning by index means an element whose name is already present replaces the
            // earlier one instead of throwing.
            foreach (var a in elements) m_katalog[a.Name] = a;
        }
        public void Add(IKatalogElement a) { m_katalog[a.Name] = a; }

        public IEnumerable<IKatalogElement> Elements => m_katalog.Values;

        public bool ContainsElement(string key) => m_katalog.ContainsKey(key);

        public bool ContainsElement(IDType<Cat> key) => m_katalog.ContainsKey(key);

        public IKatalogElement this[IDType<Cat> key] => m_katalog[key];
    

        public void Clear() { m_katalog.Clear(); }

        public T Get<T>(string name) where T : class
        {
            // GetObject deserializes on first use, so a bad entry's load or cast error first
            // appears at its first Get.
            return m_katalog[name]?.GetObject<T>();
        }

        public T Get<T>(Key<Cat,T> key) where T : class
        {
            return m_katalog[key.ID]?.GetObject<T>();
        }

    }

}
