/*
 * Holds numeric results keyed by ResultFigureType, with dictionary-like access through the
 * indexer. A read returns the first value stored for a key, or null. A write updates that entry,
 * appends a new one, or removes it when given null. Clone builds an empty instance and lets
 * CopyFrom append clones of each item, and Equals compares the two lists as sets.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Linq;

namespace Evdavik.DropZone
{
    [System.Serializable]
    public class Figures : IEquatable<Figures>
    {
        private readonly List<ResultFigure> figures;

        public Figures()
        {
            figures = new List<ResultFigure>();
        }

        public Figures Clone()
        {
            var f = new Figures();
            f.CopyFrom(this);
            return f;
        }

        public void CopyFrom(Figures other)
        {
            // Appends rather than replaces, so entries already present are kept.
            figures.AddRange(other.Items.Select(x => x.Clone()));
        }

        public double? this[ResultFigureType type]
        {
            get
            {
                return (from x in figures
                        where x.key == type
                        select (double?)x.value).FirstOrDefault();
            }
            set
            {
                var item = (from x in figures
                            where x.key == type
                            select x).FirstOrDefault();
                if (item != null)
                {

                    if (value.HasValue)
                        item.value = value.Value;
                    else
                        figures.Remove(item);
                }
                else
                {
                    if (value.HasValue)
                        figures.Add(new ResultFigure()
                        {
                            key = type,
                            value = value.Value
                        });
                }
            }
        }
        public IEnumerable<ResultFigure> Items { get { return figures; } }

        public void Clear()
        {
            figures.Clear();
        }

        public bool Equals(Figures other)
        {
            // Order is ignored and duplicates collapse, because the comparison builds a HashSet
            // that relies on ResultFigure's own equality.
            return this.figures.ContainsSameElementsAs(other.figures);
        }
    }
}
