/*
 * Stores values by string name in a NullableDictionary and mirrors every name that has an
 * IDType<TID> index into an array slot at that index, so lookups by IDType read the array
 * directly. Setters write both stores. A weakly held handler on IDType<TID>.Added grows the array
 * for each new identifier and copies that name's stored value into its slot. The single-parameter
 * subclass fixes values to object and adds indexers that cast by a typed Key.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Collections;

namespace Evdavik.Algebra.Collections
{
    public class BunchOfThings<TID,BaseThing> : IReadonlyBunchOfThings<TID,BaseThing>, IEnumerable<KeyValuePair<string, BaseThing>>
    {
        BaseThing[] m_commonMember;
        private readonly NullableDictionary<String, BaseThing> m_member;

        /// <summary>
        /// Uses the given dictionary as its store rather than copying it, then places each value
        /// whose name already has an ID index into the array.
        /// </summary>
        public BunchOfThings(NullableDictionary<String, BaseThing> member)
        {
            this.m_member = member;
            this.CommonInitialize ();

            foreach (KeyValuePair<string,BaseThing> vk in member) {
                int index = IDType<TID>.TryGet(vk.Key);
                if (index>=0) this.m_commonMember [index] = vk.Value;
            }
        }

        public BunchOfThings()
        {
            this.m_member = new NullableDictionary<String, BaseThing> ();
            this.CommonInitialize ();
        }

        public BaseThing this [String member]
        {
            get
            {
                return m_member [member];
            }

            set
            {
                this.m_member [member] = value;
                // Names unknown to IDType<TID> (negative index) stay in the dictionary only.
                int index = IDType<TID>.TryGet(member);
                if (index >= 0) this.m_commonMember [index] = value;
            }
        }

        public BaseThing this [IDType<TID> member] 
        {
            get
            {
                // Reads only the array, so values set through either indexer show here once the
                // name has an ID.
                return this.m_commonMember [member.Index];
            }

            set
            {
                this.m_member [member.Name] = value;
                this.m_commonMember [member.Index] = value;
            }
        }

        public bool ContainsKey(String member)
        {
            return this.m_member.ContainsKey (member);
        }

        /// <summary>
        /// A slot holding null reports false here, even when ContainsKey(string) finds the name in
        /// the dictionary.
        /// </summary>
        public bool ContainsKey(IDType<TID> member)
        {
            return this.m_commonMember [member.Index] != null;
        }

        /// <summary>
        /// Counts dictionary entries, including names that have no ID index.
        /// </summary>
        public int Count
        {
            get
            {
                return this.m_member.Count;
            }
        }

        public T Get<T>(string key) where T : BaseThing {
            return (T) this[key];
        }

        public T Get<T>(Key<TID, T> key) where T : BaseThing {
            return (T)this[key.ID];
        }
        public void Set<T>(string key, T value) where T : BaseThing {
            this[key] = value;
        }
        public void Set<T>(Key<TID, T> key, T value) where T : BaseThing {
            this[key.ID] = value;
        }
        /// <summary>
        /// Grows the array to exactly index + 1 slots when needed, e.g. length 3 and index 5 give a
        /// new array of 6 with the first 3 copied; smaller indexes leave it unchanged.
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
            // Subscribes to a static event through a weak reference, so the static registry does
            // not keep this instance alive. The handler removes itself once the instance is collected.
            SubscribeWeakly (this);
            // At least IDCount slots, so every currently registered ID index fits.
            int len = Math.Max (this.m_member.Count, IDType<TID>.IDCount);
            this.m_commonMember = new BaseThing[len];
            // Fills slots in the order GetNames yields the names, reading each value from the
            // dictionary.
            var toHelper = IDType<TID>.GetNames().Select(x=>this.m_member[x]).ToArray();
            Array.Copy(toHelper,this.m_commonMember,toHelper.Length);
        }
        void MyDict_Added (AddedIDHandlerArguments<string> args)
        {
            // Runs for each newly added ID: grows the array to cover its index, then copies any
            // value already stored under that name, so values set by name before registration
            // become visible by ID.
            this.EnsureIndex (args.Index);
            m_commonMember [args.Index] = m_member [args.Item];
        }

        private static void SubscribeWeakly (BunchOfThings<TID,BaseThing> self)
        {
            WeakReference weak = new WeakReference (self);
            // Declared null first so the lambda can refer to itself when it removes itself from
            // the event.
            IDDictionary<String>.AddedEventHander handler = null;
            handler = args => {
                BunchOfThings<TID,BaseThing> target = weak.Target as BunchOfThings<TID,BaseThing>;
                if (target != null) target.MyDict_Added (args);
                else IDType<TID>.Added -= handler;
            };
            IDType<TID>.Added += handler;
        }


        public IEnumerable<string> Keys => this.m_member.Keys;

        public IEnumerable<BaseThing> Values => this.m_member.Values;

        public IEnumerable<KeyValuePair<string, BaseThing>> KeyValuePairs => this.m_member;

        public IEnumerator<BaseThing> GetEnumerator()
        {
            return this.m_member.Values.GetEnumerator ();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return this.m_member.Values.GetEnumerator ();
        }

        public bool TryGetValue(string key, out BaseThing value)
        {
            return this.m_member.TryGetValue (key, out value);
        }

       IEnumerator<KeyValuePair<string, BaseThing>> IEnumerable<KeyValuePair<string, BaseThing>>.GetEnumerator()
        {
            return this.m_member.GetEnumerator ();
        }
    }
    public class BunchOfThings<TID>
        : BunchOfThings<TID,Object>, 
        IReadonlyBunchOfThings<TID>, 
        IReadonlyIndex<Key<TID, double>, double>,
        IReadonlyIndex<Key<TID, bool>,bool>,
        IReadonlyIndex<Key<TID, int>,int>,
        IReadonlyIndex<Key<TID, string>,string>
    {
        public BunchOfThings(NullableDictionary<String, Object> member) : base(member)
        {
        }
        public BunchOfThings() {}

        /// <summary>
        /// Unboxing casts: a missing value or one stored as another type throws, e.g. an int stored
        /// under a Key&lt;TID,double&gt;.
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
