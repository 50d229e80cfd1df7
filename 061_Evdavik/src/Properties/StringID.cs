/*
 * Interns names per type argument T: Create returns one shared instance per name, so Equals and ==
 * compare references, and the hash is a sequence number given at creation. Each instance also
 * carries the IDType<T> for its name, and the static Added handler updates it when the name is
 * registered after the instance was made. Creation runs under SyncLock.
 */
using System;
using System.Linq;
using Evdavik.Collections;
using System.Diagnostics;
using Evdavik.Algebra.Collections;

namespace Evdavik.Properties
{
   [DebuggerDisplay("StringID {Name}")]
   public class StringID<T>
   {
      static StringID()
      {
         IDType<T>.Added += IDType_Added;
      }

      static void IDType_Added(AddedIDHandlerArguments<string> args)
      {
         StringID<T> c;
         if (instances.TryGetValue(args.Item, out c))
            c.ID = new IDType<T>(args.Index);
      }

      static readonly HybridIndexedDictionary<StringID<T>, T> instances = new HybridIndexedDictionary<StringID<T>, T>();
      static readonly object SyncLock = new object();

      /// <summary>
      /// Next hash to hand out; starts at 1 and only increases.
      /// </summary>
      static int nNextHash = 1;
      private readonly int m_hash;
      public string Name { get; }

      public IDType<T> ID { get; private set; } = IDType<T>.Empty;

      private StringID(string name, int hash)
      {
         this.Name = name;
         if (string.IsNullOrEmpty(name))
            throw new ArgumentNullException("GenericPosition.name");
         this.ID = new IDType<T>(IDType<T>.TryGet(name));
         m_hash = hash;
      }

      public override string ToString()
      {
         return Name;
      }

      public override int GetHashCode()
      {
         return m_hash;
      }

      public override bool Equals(object obj)
      {
         return ReferenceEquals(this, obj);
      }

      public static bool operator ==(StringID<T> id1, StringID<T> id2)
      {
         return Object.ReferenceEquals(id1, id2);
      }

      public static bool operator !=(StringID<T> id1, StringID<T> id2)
      {
         return !Object.ReferenceEquals(id1, id2);
      }

      public static void Register(string name)
      {
         IDType<T>.RegisterExplicit(name);
      }

      /// <summary>
      /// Runs after nNextHash++ has been evaluated. With nNextHash at int.MaxValue - 1, the new
      /// instance gets that hash, the counter reaches int.MaxValue and this throws. That instance
      /// is never stored, and every later new name throws too.
      /// </summary>
      static private StringID<T> Add(StringID<T> sid)
      {
         if (nNextHash == int.MaxValue)
            throw new OverflowException($"Overflow in number of StringId<{typeof(T)}. {nNextHash:#,##0} instances allocated");
         return sid;
      }

      static public StringID<T> Create(string name)
      {
         lock (SyncLock)
         {
            StringID<T> c;
            if (instances.TryGetValue(name, out c))
               return c;
            return instances[name] = Add(new StringID<T>(name, nNextHash++));
         }
      }

      /// <summary>
      /// A null from the ID-keyed lookup means no instance exists yet; the name comes from the ID's
      /// string conversion.
      /// </summary>
      static public StringID<T> Create(IDType<T> name)
      {
         lock (SyncLock)
         {
            var i = instances[name];
            if (i == null)
               instances[name] = i = Add(new StringID<T>((string)name, nNextHash++));
            return i;
         }
      }
   }
}
