using System;
using System.Collections.Generic;
using Evdavik.Collections;

namespace Evdavik.Algebra.Collections
{
    /// <summary>
    /// Sehr einfacher bidirektionaler Index (2 Dictionaries).
    /// </summary>
    /// <typeparam name="TKey">Schlüsselwert, über den auf den Index zugegriffen werden kann.</typeparam>
    /// <typeparam name="TElement">Wert, der im Index hinterlegt ist.</typeparam>
    public class BidirectionalDictionary<TKey,TElement> : IBidirectionalIndex<TKey,TElement>, IBidirectionalReadonlyIndex<TKey,TElement>
    {
        /// <summary>
        /// m_elements and m_keys must stay mirror images of each other. Every mutation below
        /// touches both, so a key/element pair is reachable from either side.
        /// </summary>
        protected readonly Dictionary<TKey,TElement> m_elements=new Dictionary<TKey,TElement>();
        protected readonly Dictionary<TElement,TKey> m_keys=new Dictionary<TElement,TKey>();

        /// <summary>
        /// Reverse lookup from element to key. An unknown element throws KeyNotFoundException here;
        /// the nullable subclass overrides this.
        /// </summary>
        public virtual TKey this[TElement key]
        {
            get
            {
                return m_keys [key];
            }
        }

        public virtual TElement this[TKey key]
        {
            get
            {
                return m_elements [key];
            }
        }

        /// <summary>
        /// These are TryGet-style lookups despite the names. On false, the out value is
        /// default(TElement) or default(TKey).
        /// </summary>
        public bool ContainsKey(TKey key, out TElement element)
        {
            return this.m_elements.TryGetValue (key, out element);
        }

        public bool ContainsElement(TElement element, out TKey key)
        {
            return this.m_keys.TryGetValue (element, out key);
        }

        /// <summary>
        /// Both keys and elements must be unique. A duplicate element makes the second Add throw;
        /// the key already stored is then removed again, so the two maps still agree.
        /// </summary>
        public void Add(TKey key, TElement element)
        {
            this.m_elements.Add (key, element);
            try
            {
                this.m_keys.Add (element, key);
            }
            catch
            {
                this.m_elements.Remove (key);
                throw;
            }
        }

        public void Clear()
        {
            this.m_elements.Clear ();
            this.m_keys.Clear ();
        }

        /// <summary>
        /// Taken from m_keys.Values, so this lists the same keys as m_elements.Keys only while both
        /// maps agree.
        /// </summary>
        public IEnumerable<TKey> Keys => this.m_keys.Values;

        public IEnumerable<TElement> Elements => this.m_elements.Values;
    }

    public class NullableBidirectionalDictionary<TKey,TElement> : BidirectionalDictionary<TKey, TElement>
    {
        public TKey DefaultKey {
            get;
            set;
        }

        public TElement DefaultElement {
            get;
            set;
        }

        /// <summary>
        /// Missing lookups return DefaultKey/DefaultElement instead of throwing. Both start as
        /// default(T) until assigned. ContainsKey/ContainsElement still report absence.
        /// </summary>
        public override TKey this[TElement key] =>  (this.m_keys.TryGetValue (key, out TKey id))?id:DefaultKey;
        public override TElement this[TKey key] => (this.m_elements.TryGetValue (key, out TElement id))?id:DefaultElement;

        public NullableBidirectionalDictionary()
        {
            
        }
    }
    
}
