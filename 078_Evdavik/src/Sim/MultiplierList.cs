/*
 * Builds and holds one Multiplier per position name, in the same order as the names, and finds
 * them by typed index, name, position or plain index. The static CreateMultiplier methods turn a
 * position into a Multiplier. Within one template this is a plain multiply; across two templates
 * it is a CrossTemplateMultiply that pairs the source and target multiplies. The list can be
 * rebuilt for other templates, reset to factor 1, and asked for the positions it writes.
 */
using System.Collections.Generic;
using System.Linq;
using System;
using Evdavik.Properties;
using System.CodeDom.Compiler;

namespace Evdavik.Sim
{
    public sealed class MultiplierList
    {
        /// <summary>
        /// Parallel to m_names: entry a is the multiplier for m_names[a].
        /// </summary>
        private Multiplier[] m_list;
        private readonly IPosition[] m_names;

        public MultiplierList(IEnumerable<IPosition> names, int thread, IReadonlyTemplate template)
        {
            m_names = names.ToArray();
            CreateMultiplier(template);
        }

        public static Multiplier CreateMultiplier(string name, IReadonlyTemplate source, IReadonlyTemplate target)
        {
            // A name may join several positions with ';'. For example, "A;B" gives a multiply
            // prepared for A, with B added as an extra item.
            var array = name.Split(new[] { ';' });

            // With the same template on both sides, no cross-template wrapper is needed, and the
            // result is bound to the source template.
            if (source == target)
            {
                if (array.Length == 1)
                    return new Multiplier(source.GetSafeTemplate(array[0]).SafePrepareMultiply(source), source, -1);

                var mp = source.GetSafeTemplate(array[0]).SafePrepareMultiply(source);
                for (int i = 1; i < array.Length; i++)
                {
                    var pt = source.GetSafeTemplate(array[i]);
                    mp.AddItem(pt, pt.SafePrepareMultiply(source));
                }
                return new Multiplier(mp, source, -1);
            }
            else
            {
                // Across templates, each part is prepared once in the source and once in the
                // target, and the pair is bound to the target template.
                if (array.Length == 1)
                    return new Multiplier(
                        new CrossTemplateMultiply(
                            source.GetSafeTemplate(array[0]).SafePrepareMultiply(source),
                            target.GetSafeTemplate(array[0]).SafePrepareMultiply(target)), target, -1);
                else
                {
                    var mp = source.GetSafeTemplate(array[0]).SafePrepareMultiply(source);
                    var mpx = target.GetSafeTemplate(array[0]).SafePrepareMultiply(target);

                    for (int i = 1; i < array.Length; i++)
                    {
                        var pt = source.GetSafeTemplate(array[i]);
                        mp.AddItem(pt, pt.SafePrepareMultiply(source));
                        mpx.AddItem(pt, target.GetSafeTemplate(array[i]).SafePrepareMultiply(target));
                    }
                    return new Multiplier(new CrossTemplateMultiply(mp, mpx), target, -1);
                }
            }
        }

        public static Multiplier CreateMultiplier(IPosition name, IReadonlyTemplate source, IReadonlyTemplate target)
        {
            // Positions without an ID go through the name path, which also handles ';'-joined
            // names. With an ID, the template is looked up directly and no splitting happens.
            if (name.ID.IsEmpty)
                return CreateMultiplier(name.Name, source, target);

            var pvt = source.GetSafeTemplate(name.ID);

            if(source==target)
                return new Multiplier(pvt.SafePrepareMultiply(source), source, -1);
            else
            {
            var ptx = target.GetSafeTemplate(name.ID);
            return new Multiplier(
             new CrossTemplateMultiply(pvt.SafePrepareMultiply(source),
                                        ptx.SafePrepareMultiply(target)), target, -1);
            }
        }

        public Multiplier[] list { get { return m_list; } }
        public int Length { get { return m_names.Length; } }
        public IPosition[] Names { get { return m_names; } }

        public Multiplier this[Int<Multiplier> index]
        {
            get { return m_list[index.Index]; }
        }

        public Multiplier this[string name]
        {
            get
            {
                // A case-insensitive linear scan: the first match wins, and null is returned if
                // none matches.
                for (int a = 0; a < m_list.Length; a++)
                    if (string.Equals(name, m_names[a].Name, StringComparison.OrdinalIgnoreCase))
                        return m_list[a];

                return null;
            }
        }

        public Multiplier this[IPosition position]
        {
            get
            {
                // Matches by ID when the position has one, and otherwise falls back to the name
                // lookup; null if nothing matches.
                if(position.ID.IsEmpty)
                    return this[position.Name];

                var id = position.ID;
                for (int a = 0; a < m_list.Length; a++)
                    if (id == m_names[a].ID)
                        return m_list[a];

                return null;
            }
        }

        /// <summary>
        /// Unlike the name indexer, a missing name throws here instead of returning null.
        /// </summary>
        public int SafeGetIndex(string item)
        {
            for (int a = 0; a < m_names.Length; a++)
                if (string.Equals(m_names[a].Name, item, StringComparison.OrdinalIgnoreCase))
                    return a;

            throw new InvalidOperationException("Multiplierlist item " + item + " not found");
        }

        public double Factor(string item)
        {
            return m_list[SafeGetIndex(item)].factor;
        }

        public double Factor(int index)
        {
            return m_list[index].factor;
        }

        public void CreateMultiplier(IReadonlyTemplate template)
        {
            CreateMultiplier(template, template);
        }

        /// <summary>
        /// Replaces every multiplier with a newly created one, so any factor set earlier goes back
        /// to 1.
        /// </summary>
        public void CreateMultiplier(IReadonlyTemplate source,IReadonlyTemplate target)
        {
            m_list = new Multiplier[m_names.Length];
            for (int a = 0; a < m_names.Length; a++)
            {
                m_list[a] = CreateMultiplier(m_names[a], source, target);
            }
        }

        public static void Dump(IndentedTextWriter writer)
        {
            writer.WriteLine("Multiplier-Definition [ Nr: Zielposition=Real Multiplizierte Position]");
        }

        public void SelfMultiply(PropertyProvider simperiod)
        {
            for (int a = 0; a < m_list.Length; a++)
                m_list[a].SelfMultiply(simperiod);
        }

        /// <summary>
        /// Sets each factor back to the neutral 1 and keeps the multipliers themselves.
        /// </summary>
        public void Reset()
        {
            for (int a = 0; a < m_list.Length; a++)
                m_list[a].factor = 1;
        }

        public void Claim(EffectedPositions ep)
        {
            foreach (Multiplier m in m_list)
                m.Claim(ep);
        }
    }
}
