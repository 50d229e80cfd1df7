/*
 * Gathers history requests by item name until CreateHistory turns them into a HistoryList of
 * buffered accessors seeded with the previous year's values. After that call, registering more
 * throws.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.CodeDom.Compiler;
using Evdavik.Properties;

namespace Evdavik.Sim
{
    public class PrepareHistoryList
    {
        protected bool m_created;
        protected readonly List<HistoryRequested> m_histories; 
        public PrepareHistoryList()
        {
            m_histories = new List<HistoryRequested>();
            m_created = false;
        }

        public int Length { get { return m_histories.Count; } }

        /// <summary>
        /// A repeated name, in any letter case, returns the first index and keeps the first
        /// request's year count. A new name gets the next index, which matches its place in the
        /// HistoryList that CreateHistory builds.
        /// </summary>
        public Int<IHistory> RegisterHistory(string item, int historicyears)
        {
            if (m_created) throw new InvalidOperationException("Register History has no effect after CreateHistory");
            for (int a = 0; a < m_histories.Count; a++)
            {
                if (string.Equals(m_histories[a].item, item, StringComparison.OrdinalIgnoreCase))
                    return new Int<IHistory>(a);
            }
            int ret = m_histories.Count;

            m_histories.Add(new HistoryRequested(item, historicyears));

            return new Int<IHistory>(ret);
        }

        public HistoryList CreateHistory(PropertyProvider vorjahr)
        {
            List<IHistory> Last = new List<IHistory>();

            foreach(var i in m_histories)
            {
              // Each item's previous-year value is read from vorjahr at this point and buffered as
              // its period -1 value.
              Last.Add(new HistoryAccessorBuffered(i.item,vorjahr[i.item]));
            }

            // Set only after every accessor is built; a later call still builds a new list from
            // the same requests.
            m_created = true;

            return new HistoryList(Last.ToArray());
        }

        public void Dump(IndentedTextWriter writer)
        {
            writer.Indent++;
            
            if(m_histories.Count==0)
            {
                writer.WriteLine("Leer");
            }else
            {
                int idx = 0;
                foreach(var item in m_histories)
                {
                    // Each line shows index, item name and requested years, for example "0: X, 2
                    // Jahr(e)".
                    writer.WriteLine("{0}: {1}, {2} Jahr(e)",idx,item.item,item.historyyears);
                    idx++;
                }
            }
            writer.Indent--;
        }

        protected class HistoryRequested
        {
            public readonly string item;
            public readonly int historyyears;

            public HistoryRequested(string item, int historyyears)
            {
                this.item = item;
                this.historyyears = historyyears;
            }
        }
    }
}
