/*
 * Keeps values only in an array indexed by IDType<TID> index; string access first resolves the
 * name to an ID through IDType<TID>.RegisterExplicit. A null slot counts as absent for Count,
 * ContainsKey, Keys, Values and enumeration. CommonInitialize subscribes MyDict_Added to
 * IDType<TID>.Added, which grows the array for each new identifier, and Dispose removes that
 * subscription and drops the array. The single-parameter subclass stores object values and adds
 * indexers that cast by a typed Key.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Collections;

namespace Evdavik.Algebra.Collections
{
    public class BunchOfThingsAuto<TID,BaseThing> : IReadonlyBunchOfThings<TID,BaseThing>, IDisposable,
        IEnumerable<KeyValuePair<string, BaseThing>>,
        IEnumerable<KeyValuePair<IDType<TID>, BaseThing>>
    {
        protected BaseThing[] m_commonMember;

        /// <summary>
        /// Bessere Performance, nutzt Indexpositionen in der IDKonstante
        /// </summary>
        /// <param name="member"></param>
        public BunchOfThingsAuto(IEnumerable<KeyValuePair<String,BaseThing>> member)
        {
            // Registers all names before CommonInitialize so the array, sized from IDCount, holds
            // their indexes; the Added handler is not subscribed yet during this loop.
            foreach(var vk in member) IDType<TID>.RegisterExplicit (vk.Key);
            this.CommonInitialize ();

            // Second pass resolves each name again to its ID and stores the value in that slot.
            foreach (var vk in member) this[IDType<TID>.RegisterExplicit(vk.Key)] = vk.Value;

        }
        public BunchOfThingsAuto()
        {
            this.CommonInitialize ();
        }
        /// <summary>
        /// Resets every slot to default but keeps the array length and the event subscription.
        /// </summary>
        public void Clear()
        {
            for (int i = 0; i < this.m_commonMember.Length; i++)
                this.m_commonMember [i] = default(BaseThing);
        }

        public BaseThing this [String member]
        {
            get
            {
                // Resolves the name through RegisterExplicit even on read, unlike
                // ContainsKey(string), which uses TryGet.
                return this[IDType<TID>.RegisterExplicit(member)];
            }

            set
            {
                this[IDType<TID>.RegisterExplicit(member)] = value;
            }
        }

		public BaseThing this[IDType<TID> member]
        {
            get
            {
                return this.m_commonMember [member.Index];
            }

            set
            {
                this.m_commonMember [member.Index] = value;
            }
        }

        public bool ContainsKey(String member)
        {
            // A name with no ID (negative index) is reported absent without touching the array.
            int index = IDType<TID>.TryGet(member);

            return (index < 0) ? false
                : this.m_commonMember [index] != null;
        }

		public bool ContainsKey(IDType<TID> member)
        {
            return this.m_commonMember [member.Index] != null;
        }

        public int Count
        {
            get
            {
                // Counts non-null slots, so storing null under a name drops it from Count, Keys,
                // Values and enumeration.
                return this.m_commonMember.Count (x => x != null);
            }
        }

        public T Get<T>(string key) where T : BaseThing {
            return (T)this[key];
        }

        public TElement Get<TElement>(Key<TID, TElement> key) where TElement : BaseThing {
            return (TElement)this[key.ID];
        }

        public void Set<T>(string key, T value) where T : BaseThing {
            this[key] = value;
        }
        public void Set<T>(Key<TID, T> key, T value) where T : BaseThing {
            this[key.ID] = value;
        }
        /// <summary>
        /// Grows to exactly index + 1 slots, e.g. length 4 and index 4 give 5 slots with the 4 old
        /// values copied.
        /// </summary>
        protected void EnsureIndex(int index)
        {
            if (index >= this.m_commonMember.Length)
            {
                BaseThing[] newCommonMember = new BaseThing[index + 1];
                Array.Copy(this.m_commonMember, newCommonMember, this.m_commonMember.Length);
                this.m_commonMember = newCommonMember;
            }
        }
        private void CommonInitialize()
        {
            IDType<TID>.Added += new IDDictionary<String>.AddedEventHander (MyDict_Added);
            this.m_commonMember = new BaseThing[IDType<TID>.IDCount];

        }
        /// <summary>
        /// Only grows the array; the new ID's slot starts at default.
        /// </summary>
        void MyDict_Added (AddedIDHandlerArguments<string> args)
        {
            this.EnsureIndex (args.Index);
        }


        /// <summary>
        /// Builds a new IDType&lt;TID&gt; from each non-null slot's position.
        /// </summary>
        public IEnumerable<IDType<TID>> Keys => this.m_commonMember
                .Select((x,i)=>new { Value = x, Index = i })
                .Where(p=>p.Value!=null)
                .Select(p=>new IDType<TID>(p.Index));

        public IEnumerable<BaseThing> Values => this.m_commonMember.Where(x=>x!=null);

        /// <summary>
        /// Walks the registered name/index pairs and keeps those whose slot is non-null, in the
        /// order GetNameValuePairs yields them.
        /// </summary>
        public IEnumerable<KeyValuePair<string, BaseThing>> KeyValuePairs => IDType<TID>.GetNameValuePairs()
                .Where(x=>m_commonMember[x.Value]!=null)
                .Select(x=>new KeyValuePair<String,BaseThing>(x.Key,m_commonMember[x.Value]));

        public IEnumerator<BaseThing> GetEnumerator()
        {
            return Values.GetEnumerator ();
        }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return Values.GetEnumerator ();
        }

        IEnumerator<KeyValuePair<string, BaseThing>> IEnumerable<KeyValuePair<string, BaseThing>>.GetEnumerator()
        {
            return KeyValuePairs.GetEnumerator ();
        }

        IEnumerator<KeyValuePair<IDType<TID>, BaseThing>> IEnumerable<KeyValuePair<IDType<TID>, BaseThing>>.GetEnumerator()
        {
            return IDType<TID>.GetNameValuePairs()
                .Where(x => this.m_commonMember[x.Value] != null)
                .Select(x => new KeyValuePair<IDType<TID>, BaseThing>(new IDType<TID>(x.Value), this.m_commonMember[x.Value]))
            .GetEnumerator();

        }

        #region IDisposable Support
        private bool disposedValue = false; // Dient zur Erkennung redundanter Aufrufe.

        protected virtual void Dispose(bool disposing)
        {
            if (!disposedValue)
            {
                // Only an explicit Dispose unsubscribes; the removal works because a new delegate
                // for the same method and instance compares equal to the one added.
                if (disposing)
                {
                    IDType<TID>.Added -= new IDDictionary<String>.AddedEventHander(MyDict_Added); ;
                }

                // From here on the array is null, so any indexer or enumeration on the disposed
                // instance throws.
                this.m_commonMember=null;
                disposedValue = true;
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
    }
    public class BunchOfThingsAuto<TID> :
        BunchOfThingsAuto<TID,Object>, 
        IReadonlyBunchOfThings<TID>, 
        IReadonlyIndex<Key<TID, double>, double>,
        IReadonlyIndex<Key<TID, bool>,bool>,
        IReadonlyIndex<Key<TID, int>,int>,
        IReadonlyIndex<Key<TID, string>,string>
    {
        public BunchOfThingsAuto(IEnumerable<KeyValuePair<String,Object>> member) : base(member) { }
        public BunchOfThingsAuto() : base() { }

        /// <summary>
        /// Unboxing casts: an empty slot or a value of another boxed type throws, e.g. an int
        /// stored under a Key&lt;TID,double&gt;.
        /// </summary>
        public double this[Key<TID,double> key] {
            get {
                return (double)this[key.ID];
            }
            set {
                this[key.ID] = value;
            }
        }
        public string this[Key<TID,string> key] {
            get {
                return (String)this[key.ID];
            }
            set {
                this[key.ID] = value;
            }
        }
        public int this[Key<TID,int> key] {
            get {
                return (int)this[key.ID];
            }
            set {
                this[key.ID] = value;
            }
        }
        public bool this[Key<TID,bool> key] {
            get {
                return (bool)this[key.ID];
            }
            set {
                this[key.ID] = value;
            }
        }
    }
}
