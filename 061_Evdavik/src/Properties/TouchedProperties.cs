/*
 * Records which named positions an operation touches and how, as op flags. Each position also has
 * an order number that groups writable positions, with ushort.MaxValue meaning no order yet.
 * EffectedPositions keeps one entry per name, ignoring case under the current culture, and merges
 * repeated adds and unions into it. Reading Order locks the value, after which a writable position
 * that still has no order keeps none.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using Evdavik.Algebra;
using Evdavik.Collections;

namespace Evdavik.Properties
{
   [DebuggerDisplay("EffectedPosition {position} {operation}")]
   public class EffectedPosition
   {
      public readonly string position;
      public op operation { get; private set; }

      private ushort m_order;
      private bool m_orderlocked;

      public EffectedPosition(string position, op op, ushort order = ushort.MaxValue)
      {
         this.position = position;
         this.operation = op;
         this.m_order = order;
      }

      internal EffectedPosition(EffectedPosition other)
         : this(other.position, other.operation, other.m_order)
      {
         // The copy keeps the lock state, so a frozen unset order stays frozen.
         m_orderlocked = other.m_orderlocked;
      }

      public void MergeWith(EffectedPosition position)
      {
         MergeWith(position.operation, position.m_order);
      }

      /// <summary>
      /// A position that already writes takes a new order only from another write, and only while
      /// its own order is unset and unlocked. A position that did not write takes the order of an
      /// incoming write unconditionally. Example: Read at 3, then Write at 5, gives Read|Write at
      /// 5; a further Write at 7 leaves it at 5.
      /// </summary>
      public void MergeWith(op other, ushort order)
      {
         if (operation.HasFlag(op.Write))
         {
            if (order != m_order && m_order == ushort.MaxValue && other.HasFlag(op.Write))
            {
               if (m_order == ushort.MaxValue && !m_orderlocked)
                  m_order = order;
               else if (m_order != ushort.MaxValue)
                  throw new InvalidOperationException("cannot change order of writeable positions. This would put them in different locks");
            }
         }
         else if (other.HasFlag(op.Write))
            m_order = order;

         operation |= other;
      }

      public ushort Order
      {
         get
         {
            m_orderlocked = true;
            return m_order;
         }
      }
   }

   public class EffectedPositions
   {
      private readonly Dictionary<string, EffectedPosition> m_effected;

      public EffectedPositions()
      {
         m_effected = new Dictionary<string, EffectedPosition>(StringComparer.CurrentCultureIgnoreCase);
      }

      public virtual void Claim(IExecutive e)
      {
         e.Claim(this);
      }

      public virtual void Clear()
      {
         m_effected.Clear();
      }

      /// <summary>
      /// A repeated name merges into the existing entry instead of adding a second one.
      /// </summary>
      public virtual void Add(string position, op op, ushort order = ushort.MaxValue)
      {
         EffectedPosition p;
         if (m_effected.TryGetValue(position, out p) == true)
            p.MergeWith(op, order);
         else
            m_effected.Add(position, new EffectedPosition(position, op, order));
      }

      public void Add(IEnumerable<string> positions, op op, ushort order = ushort.MaxValue)
      {
         foreach (var s in positions)
            Add(s, op, order);
      }

      public bool Contains(string position)
      {
         return m_effected.ContainsKey(position);
      }

      /// <summary>
      /// True only when every flag in op is set on the position; an op with no flags matches any
      /// recorded position.
      /// </summary>
      public bool Contains(string position, op op)
      {
         EffectedPosition epos;
         if ((this.m_effected.TryGetValue(position, out epos) == true) && ((epos.operation & op) == op))
            return true;
         return false;
      }

      /// <summary>
      /// Merges copies of other's entries, so later changes here leave other's objects untouched.
      /// </summary>
      public virtual void UnionWith(EffectedPositions other)
      {
         foreach (var either in other.m_effected.Values)
         {
            EffectedPosition epos;
            if (m_effected.TryGetValue(either.position, out epos) == true)
               epos.MergeWith(either);
            else
               m_effected.Add(either.position, new EffectedPosition(either));
         }
      }

      public IEnumerable<string> ByOperation(op operation)
      {
         return from pair in m_effected.Values where (pair.operation & operation) == operation select pair.position;
      }

      /// <summary>
      /// Reading Order locks each matching position's order. Groups come highest order first, so
      /// the unordered ushort.MaxValue group leads. The query is lazy, and the locking happens on
      /// enumeration.
      /// </summary>
      public IEnumerable<IGrouping<ushort, string>> PositionByOperation(op operation)
      {
         var byorder = from pair in m_effected.Values where (pair.operation & operation) == operation group pair.position by pair.Order;
         return byorder.OrderByDescending(x => x.Key);
      }

      /// <summary>
      /// Live view of the entries, not a copy.
      /// </summary>
      public IEnumerable<EffectedPosition> Effects
      {
         get { return m_effected.Values; }
      }
   }
}
