/*
 * Collects dispensers before a Destiny is created. Each registered allocator or distribution gets
 * a dispenser whose index equals its list position and whose name is unique ignoring case. Every
 * Register overload ends in the four-argument RegisterA, which returns the existing index when the
 * same allocator instance is registered again. Lock, called by the Destiny constructor, freezes
 * registration and NegPeriods and makes RowLength readable; buffers, names and groups can still be
 * changed afterwards. Callbacks queued with CallBackWhenFinished run when SignalFinished is
 * called.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Basics;
// using Evdavik.Basics.Adapter;  (nothing used from it)
// using Evdavik.Destiny.Adapter;  (nothing used from it)

namespace Evdavik.Destiny
{
    public class DestinyComposer : IDestinyDefinition
    {
        protected readonly List<Dispenser> m_rn;
        protected readonly Dictionary<string, Dispenser> m_names;
        public DispenserGroups Groups { get; }
        /// <summary>
        /// Run in registration order by SignalFinished.
        /// </summary>
        private readonly List<Action> m_callbacks = new List<Action>();

        /// <summary>
        /// Set by Lock; once true, RegisterA and RegisterNegPeriod throw.
        /// </summary>
        public bool m_started;
        private int m_NegPeriods;

        public DestinyComposer()
        {
            m_rn = new List<Dispenser>();
            m_names = new Dictionary<string, Dispenser>(StringComparer.OrdinalIgnoreCase);
            Groups = new DispenserGroups();
        }

        public void CallBackWhenFinished(Action action)
        {
            m_callbacks.Add(action);
        }

        public void SignalFinished()
        {
            // The callbacks are kept, so calling SignalFinished again runs all of them again.
            foreach (var action in m_callbacks) action();
        }

        public void RegisterNegPeriod(int period)
        {
            if (m_started)
                throw new InvalidOperationException("cannot change start");
            // Keeps the largest request: registering 3 and then 1 leaves NegPeriods at 3.
            m_NegPeriods = Math.Max(period, m_NegPeriods);
        }


        public int NegPeriods => m_NegPeriods;

        public int CurrentLength => m_rn.Count;

        int IDestinyDefinition.RowLength
        {
            get
            {
                // Readable only after Lock, when the count can no longer grow.
                if (!m_started) throw new NotSupportedException("not locked yet");
                return m_rn.Count;
            }
        }


        public void Lock()
        {
            m_started = true;
        }


        public void CheckValid()
        {
            foreach (var dispenser in m_rn)
            {
            }
        }


        public Dispenser GetDispenser(Int<Dispenser> index)
        {
            return m_rn[index.Index];
        }


        public Int<Dispenser> RegisterA(IAllocator allocator, Destiny.Drawing drawing, AllocationType sampling)
        {
            return RegisterA(allocator, drawing, sampling, string.Empty);
        }


        public Int<Dispenser> RegisterA(IAllocator allocator)
        {
            return RegisterA(allocator, Destiny.Drawing.PerPeriod, AllocationType.Drawing, string.Empty);
        }


        /// <summary>
        /// A distribution that is already an allocator is registered as it is. Otherwise it is
        /// wrapped in a new GenericAllocator, so registering the same plain distribution twice
        /// creates two dispensers, because the wrappers are different instances.
        /// </summary>
        public Int<Dispenser> RegisterD(IDistribution distribution, Destiny.Drawing drawing, string name)
        {
            return RegisterA((distribution as IAllocator) ?? new GenericAllocator(distribution), drawing, AllocationType.Drawing, name);
        }


        public Int<Dispenser> RegisterD(IDistribution distribution, Destiny.Drawing drawing, AllocationType sampling, string name)
        {
            return RegisterA((distribution as IAllocator) ?? new GenericAllocator(distribution), drawing, sampling, name);
        }


        public Int<Dispenser> RegisterD(IDistribution distribution, Destiny.Drawing drawing, AllocationType sampling)
        {
            return RegisterA((distribution as IAllocator) ?? new GenericAllocator(distribution), drawing, sampling, string.Empty);
        }


        public Int<Dispenser> RegisterD(IDistribution distribution)
        {
            return RegisterA((distribution as IAllocator) ?? new GenericAllocator(distribution), Destiny.Drawing.PerPeriod, AllocationType.Drawing, string.Empty);
        }


        public void RenameDispenser(Dispenser d, string newname)
        {
            if (!string.IsNullOrEmpty(newname))
            {
                // Find ignores case, so renaming to a taken name that differs only in case throws,
                // even when that name is the dispenser's own.
                if (Find(newname).IsValid)
                    throw new InvalidOperationException("Randomnumber-Name " + newname + " already in use");
            }

            // The indexer throws KeyNotFoundException when the old name is not registered, and a
            // different dispenser under that name is rejected.
            if (m_names[d.Name] != d) throw new InvalidOperationException($"Randomnumber-Name {d.Name} not found");

            // The dictionary key is moved before the dispenser itself is renamed, so Find and the
            // dispenser's Name agree afterwards.
            m_names.Remove(d.Name);
            m_names[newname] = d;
            d.Rename(newname);
        }

        public void RenameDispenser(Int<Dispenser> index, string newname) => RenameDispenser(GetDispenser(index), newname);




        public Int<Dispenser> RegisterA(IAllocator schaden, Destiny.Drawing drawing, string name)
        {
            return RegisterA(schaden, drawing, AllocationType.Drawing, name);
        }

        public Int<Dispenser> RegisterA(IAllocator allocator, Destiny.Drawing drawing, AllocationType sampling, string name)
        {
            // The name check runs before the locked check, so a taken name reports that error even
            // after Lock.
            if (!string.IsNullOrEmpty(name))
            {
                var ff = Find(name);
                if (ff.IsValid) throw new InvalidOperationException("Randomnumber-Name " + name + " already in use");
            }

            if (m_started)
                throw new InvalidOperationException("cannot add verteilung after start");

            // Outside PerPeriodDistinct, an allocator instance that any dispenser already holds
            // returns that allocator's Index, stamped when it was added; the new drawing, sampling
            // and name are then ignored.
            if (drawing.type!=Destiny.DrawingType.PerPeriodDistinct && allocator!=null)
            {
                for (int i = 0; i < m_rn.Count; ++i)
                    foreach (var s in m_rn[i].GenerationProvider)
                    {
                        if (s == allocator)
                        {
                            return s.Index;
                        }
                    }
            }

            // The new index equals the list position, which Destiny and DestinyPollProvider rely
            // on.
            var index = new Int<Dispenser>(m_rn.Count);
            var rn = new Dispenser(name, allocator, sampling, drawing, index);

            m_rn.Add(rn);
            m_names.Add(rn.Name, rn);
            return index;
        }


        /// <summary>
        /// The first buffer must be non-null; once a buffer is set, null leaves it unchanged and a
        /// non-null value replaces it.
        /// </summary>
        public void SetBuffer(Int<Dispenser> index, ISampleBufferProvider buffer)
        {
            var rn = m_rn[index.Index];
            if (rn.Buffer == null)
            {
                rn.Buffer = buffer ?? throw new ArgumentNullException("RandomNumberProvider." + nameof(buffer));
            }
            else
            {
                if(buffer!=null)rn.Buffer = buffer;
            }
        }


        public Int<Dispenser> Find(string name)
        {
            if (m_names.TryGetValue(name, out var f)) return f.Index;
            else return Int<Dispenser>.Invalid;
        }

        public Int<Dispenser> FindSafe(string name)
        {
            if (m_names.TryGetValue(name, out var f)) return f.Index;
            else throw new ArgumentException("Destiny: Element " + name + " not found");
        }


        /// <summary>
        /// Last and First throw InvalidOperationException for a dispenser with no generations, for
        /// example one registered with a null allocator or one whose generations were cleared.
        /// </summary>
        public IAllocator GetLastGenerationProvider(Int<Dispenser> index)
        {
            return m_rn[index.Index].GenerationProvider.Last();
        }

        public SampleGeneration GetFirstGeneration(Int<Dispenser> index)
        {
            return m_rn[index.Index].Generations.First();
        }

        public IEnumerable<Dispenser> GetDispenser()
        {
            return m_rn;
        }
    }
}
