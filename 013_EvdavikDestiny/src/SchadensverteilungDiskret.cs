/*
 * Step distribution over sections. Each Section starts at a fraction of [0,1) and supplies the
 * value for every level from its start up to the next section's start. A draw takes an int from
 * the shared generator under lock and finds the last section whose scaled start is at or below it.
 * To avoid scanning every section, the int range is split into 16 buckets of 2^27. m_EndIndex
 * holds, for each bucket, the last section starting at or before the bucket's end, so a lookup
 * walks backward from there.
 */
using System;

namespace Evdavik.Destiny
{

    [Serializable]
    public class SchadensverteilungDiskret : Schadensverteilung
    {
        public struct Section
        {
            public readonly double dStartsAt;

            public readonly int iStartsAt;

            public readonly double value;

            public Section(double StartAt, double value)
            {
                if (StartAt > 1)
                {
                    throw new ArgumentException("Section.StartAt > 1.0");
                }

                dStartsAt = StartAt;
                iStartsAt = (int)(StartAt * int.MaxValue);
                this.value = value;
            }

            public override string ToString()
            {
                return string.Format("from {0:0.##}:{1}", dStartsAt, value);
            }
        }

        protected int[] m_EndIndex;

        protected Section[] m_sections;

        public SchadensverteilungDiskret(Section[] sections)
        {
            // Requires at least two sections, the first starting at exactly 0, with starts
            // strictly ascending and later starts in (0,1).
            if (sections.Length < 2)
            {
                throw new ArgumentException("minimum 2 sections necessary");
            }

            if (sections[0].dStartsAt != 0)
            {
                throw new ArgumentException("first section not starting at 0.0");
            }

            for (int i = 1; i < sections.Length; i++)
            {
                if (sections[i - 1].dStartsAt >= sections[i].dStartsAt)
                {
                    throw new ArgumentException("sections nicht sortiert");
                }
                else if (sections[i].dStartsAt >= 1 || sections[i].dStartsAt < 0)
                {
                    throw new ArgumentException("StartAt > 1.0");
                }
            }

            m_sections = sections;

            m_EndIndex = new int[16];
            // The top bucket ends at int.MaxValue, so its end section is always the last one.
            m_EndIndex[15] = m_sections.Length - 1;

            for (int i = 1; i < 16; i++)
            {
                // Bucket size int.MaxValue / 16 + 1 is 134217728 (2^27), so bucket i-1 ends at i *
                // 2^27 - 1. For example, i = 1 gives 134217727, and i = 15 gives 2013265919, which
                // stays within int range.
                m_EndIndex[i - 1] = FindSectionEnd(i * (int.MaxValue / 16 + 1) - 1);
            }
        }

        protected int FindSectionEnd(int niveau)
        {
            int n = m_sections.Length - 1;
            // The loop stops because section 0 starts at 0 and niveau is not negative.
            while (m_sections[n].iStartsAt > niveau)
            {
                n--;
            }
            return n;
        }

        public override double Draw()
        {
            return GenerateOccurence();
        }

        public override double Draw(double niveau)
        {
            // The level is scaled and truncated, so 1.0 gives int.MaxValue, which falls in bucket
            // 15.
            return FindSection((int)(niveau * (double)int.MaxValue));
        }

        public double FindSection(int niveau)
        {
            // Shifting right by 27 gives the bucket index 0 to 15 for a non-negative int. Example:
            // sections at 0 and 0.5 with values 1 and 2, and niveau 1073741824, give bucket 8.
            // That bucket's end is section 1, whose start 1073741823 is at or below niveau, so the
            // result is 2.
            int n = m_EndIndex[niveau >> 27];
            while (m_sections[n].iStartsAt > niveau)
            {
                n--;
            }
            return m_sections[n].value;
        }

        protected double GenerateOccurence()
        {
            int next;
            // Only the call to the shared generator is locked; the section lookup only reads fixed
            // arrays.
            lock(m_generator)
            {
                next = m_generator.Next();
            }
            return FindSection(next);
        }

        #region Codegeneration

        public override void Dump(System.CodeDom.Compiler.IndentedTextWriter writer)
        {
            writer.WriteLine(ToString());
        }

        #endregion


        public override string ToString()
        {
            // Lists each section as "from start:value", joined with "; ".
            System.Collections.Generic.List<string> stl = new System.Collections.Generic.List<string>();
            foreach (Section s in m_sections)
            {
                stl.Add(s.ToString());
            }
            return string.Format("Diskrete Verteilung " + String.Join("; ", stl.ToArray()));
        }

        #region ComparableTo

        public override double DistributionPossibility()
        {
            return 1.0;
        }

        public override int MinimumSample()
        {
            return 1000;
        }

        #endregion
    }
}
