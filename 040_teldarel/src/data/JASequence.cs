using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Evdavik.Properties;

namespace teldarel.data
{
    /// <summary>A plan year: a statement with the targets the plan input sets for it.</summary>
    public class Planjahr : Jahresabschluss
    {
        /// <summary>Year (jahrgang) of the reference statement the targets relate to.</summary>
        public string refjahr;
        public double VorgabeUmsatz;
        public double VorgabeUmsatzaenderung;
        public double VorgabePercent;
    }

    /// <summary>Consecutive statements, oldest first.</summary>
    public class JASequence : IEnumerable<Jahresabschluss>
    {
        readonly Jahresabschluss[] m_items;
        public JASequence(IEnumerable<Jahresabschluss> items) { m_items = items.ToArray(); }

        public int Length => m_items.Length;
        public Jahresabschluss this[int index] { get => m_items[index]; set => m_items[index] = value; }
        /// <summary>The statements as simulation periods.</summary>
        public PropertyProvider[] AsArray1() => m_items.Cast<PropertyProvider>().ToArray();
        public static implicit operator PropertyProvider[](JASequence s) => s?.AsArray1();
        /// <summary>Copies the first <paramref name="length"/> statements to the start of target.</summary>
        public void CopyTo(PropertyProvider[] target, int length) => Array.Copy(m_items, 0, target, 0, length);

        public IEnumerator<Jahresabschluss> GetEnumerator() => ((IEnumerable<Jahresabschluss>)m_items).GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }

    /// <summary>
    /// Working copies ("alternatives") of a series of statements: each copy follows the copy before
    /// it, the first one keeps the original's previous year; the originals stay unchanged.
    /// </summary>
    public class JASequenceAlternativeManager : IJAManager
    {
        public string Name { get; }
        public int Alternative { get; }
        public object custom { get; }
        public JAParameter param { get; }
        public JASequence Sequence { get; }

        public JASequenceAlternativeManager(string name, IEnumerable<Jahresabschluss> items, int alternative = 0, IPropertyProviderCreator template = null)
        {
            Name = name;
            Alternative = alternative;
            var src = items.ToArray();
            var source = src.FirstOrDefault()?.JAManager;
            custom = source?.custom;
            param = source?.param;
            var copies = new Jahresabschluss[src.Length];
            for (int i = 0; i < src.Length; i++)
            {
                copies[i] = (Jahresabschluss)src[i].CreateCopy(template);
                copies[i].enddate = src[i].enddate;
                copies[i].bezeichnungformat = src[i].bezeichnungformat;
                copies[i].SetJAManager(this, i == 0 ? src[i].Vorjahr : copies[i - 1], i == 0 && src[i].Vorjahr == null);
            }
            Sequence = new JASequence(copies);
        }

        public JASequenceAlternativeManager(string name, IEnumerable<Jahresabschluss> items, IPropertyProviderCreator template)
            : this(name, items, 0, template) { }
    }

    /// <summary>
    /// Copy of a statement whose previous year is a copy as well, so changes to the copy (e.g. by a
    /// normalizer) touch neither the statement nor its previous year.
    /// </summary>
    public class JAROVorjahrAlternativeManager : JAAlternativeManager
    {
        public JAROVorjahrAlternativeManager(Jahresabschluss ja, IPropertyProviderCreator template = null) : base(ja, template)
        {
            Alternative.IsPrevPinned = true;
            var vj = ja.Vorjahr;
            if (vj == null) return;
            var copy = (Jahresabschluss)vj.CreateCopy();
            copy.enddate = vj.enddate;
            copy.SetJAManager(vj.JAManager, vj.Vorjahr, vj.Vorjahr == null);
            Alternative.SetJAManager(ja.JAManager, copy, false);
        }
    }

    /// <summary>Read-only copies of a series of statements (e.g. the actual years as previous periods of a simulation).</summary>
    public class JAROSequenceAlternativeManager : JASequenceAlternativeManager
    {
        public JAROSequenceAlternativeManager(string name, IEnumerable<Jahresabschluss> items, IPropertyProviderCreator readonlytemplate = null)
            : base(name, items, 0, readonlytemplate) { foreach (Jahresabschluss ja in Sequence) ja.IsPrevPinned = true; }
    }

    /// <summary>
    /// A series of statements continued from given previous periods: copies of the statements,
    /// the first one following the last previous period (Sequence2).
    /// </summary>
    public class JANewSequence : IJAManager
    {
        public object custom { get; }
        public JAParameter param { get; }
        public JASequence Sequence2 { get; }

        public JANewSequence(IEnumerable<PropertyProvider> prevPeriods, PropertyProvider[] sequence) : this(prevPeriods, sequence.Cast<Jahresabschluss>()) { }
        /// <summary>A JASequence converts to both forms above; this picks the sequence form.</summary>
        public JANewSequence(IEnumerable<PropertyProvider> prevPeriods, JASequence sequence) : this(prevPeriods, (IEnumerable<Jahresabschluss>)sequence) { }

        public JANewSequence(IEnumerable<PropertyProvider> prevPeriods, IEnumerable<Jahresabschluss> sequence)
        {
            var src = sequence.ToArray();
            var vj = prevPeriods?.LastOrDefault() as Jahresabschluss;
            custom = src.FirstOrDefault()?.JAManager?.custom;
            param = src.FirstOrDefault()?.JAManager?.param;
            var copies = new Jahresabschluss[src.Length];
            for (int i = 0; i < src.Length; i++)
            {
                copies[i] = (Jahresabschluss)src[i].CreateCopy();
                copies[i].enddate = src[i].enddate;
                copies[i].SetJAManager(this, vj, vj == null);
                vj = copies[i];
            }
            Sequence2 = new JASequence(copies);
        }
    }

    /// <summary>Statements following a given one: copies of it dated one year later each.</summary>
    public class JASuccessorManager : IJAManager
    {
        public string Name { get; }
        public object custom { get; }
        public JAParameter param { get; }
        readonly Jahresabschluss m_prev;
        readonly IPropertyProviderCreator m_template;
        public Jahresabschluss[] Successors { get; }
        public Jahresabschluss Successor => Successors[0];

        public JASuccessorManager(string name, Jahresabschluss prev, IPropertyProviderCreator template = null, int years = 1)
        {
            Name = name;
            m_prev = prev;
            m_template = template;
            custom = prev.JAManager?.custom;
            param = prev.JAManager?.param;
            Successors = Create(Math.Max(1, years));
        }

        Jahresabschluss[] Create(int years)
        {
            var r = new Jahresabschluss[years];
            var vj = m_prev;
            for (int i = 0; i < years; i++)
            {
                r[i] = (Jahresabschluss)m_prev.CreateCopy(m_template);
                r[i].enddate = vj.enddate.AddYears(1);
                r[i].SetJAManager(this, vj, false);
                vj = r[i];
            }
            return r;
        }

        /// <summary>The last <paramref name="years"/> statements of the chain ending with the (last) successor (the plan years followed by the advanced years: 042/084 frames, 085).</summary>
        public JASequence ExtendedSequence(int years)
        {
            var r = new List<Jahresabschluss>();
            for (var j = Successors.Last(); j != null && r.Count < years; j = j.Vorjahr) r.Insert(0, j);
            return new JASequence(r);
        }
    }
}
