/*
 * Registers the soft-facts extension, which gives each document an auto-created RN.SoftFacts
 * member holding the answers, and exposes the soft-facts definition from the central catalog.
 * SoftFacts keeps the answers as a list of answer groups. Lookups by index search the groups in
 * order, and AntwortGruppe finds or creates a group by its number.
 */
using Evdavik;
using Evdavik.Services;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using norlebex.FinanzNav.definition;

namespace norlebex.FinanzNav
{
    [Extension("FNSoftFacts", "Soft-Facts"), ConfigFile("RN.SoftFacts", "Finanznavigator Soft-Facts", typeof(definition.SoftFacts))]
    public class SFExtension : Extension
    {
        public SFExtension()
        {
            m_DisplayName = "FN-Softfacts";
            AddSpecification(new MemberSpecification("RN.SoftFacts", typeof(SoftFacts), "RNSoftFacts") { AutoCreate = true });
        }

        /// <summary>
        /// Reads the definition.SoftFacts entry from the catalog under RN.SoftFacts; this is a
        /// different type from the answer class below.
        /// </summary>
        public static definition.SoftFacts SoftFacts => Central.Instance.Catalog().Get<definition.SoftFacts>(mykatalog);

        private static Evdavik.Key<Cat, definition.SoftFacts> mykatalog = new Evdavik.Key<Cat, definition.SoftFacts>("RN.SoftFacts");
     
    }

    public class SoftFacts
    {
        public int softgesamt= 0;

        public int gesamt = -1;

        protected System.Collections.Generic.List<AntwortGruppe> m_gruppen = new System.Collections.Generic.List<AntwortGruppe>();

        [System.Xml.Serialization.XmlElement("AntwortGruppe")]
        public AntwortGruppe[] gruppen
        {
            get
            {
                return m_gruppen.ToArray();
            }
            set
            {
                m_gruppen.Clear();
                if (value != null)
                    m_gruppen.AddRange(value);
            }
        }

        /// <summary>
        /// Returns the answer from the first group whose indexer yields one, or null when none
        /// does.
        /// </summary>
        public antwort Find(string index)
        {
            foreach (AntwortGruppe g in gruppen)
            {
                antwort a = g[index];

                if (!Microsoft.VisualBasic.Information.IsNothing((object)a))
                    return a;
            }
            return null;
        }

        /// <summary>
        /// False when there are no groups; otherwise true only if every group reports itself full.
        /// </summary>
        public bool IsFull()
        {
            if ((Microsoft.VisualBasic.Information.IsNothing((object)gruppen)) || gruppen.Length == 0)
                return false;
            bool isfull = true;

            foreach (AntwortGruppe g in gruppen)
                isfull &= g.IsFull();

            return isfull;
        }

        /// <summary>
        /// Reading returns the first matching answer's value, or -1 if no group has the index.
        /// Writing sets the value in every group holding that index and does nothing when none
        /// does.
        /// </summary>
        public int this[string index]
        {
            get
            {
                foreach (AntwortGruppe g in gruppen)
                {
                    antwort a = g[index];

                    if (!Microsoft.VisualBasic.Information.IsNothing((object)a))
                        return a.Antwort;
                }
                return -1;
            }
            set
            {
                foreach (AntwortGruppe g in gruppen)
                {
                    antwort a = g[index];

                    if (!Microsoft.VisualBasic.Information.IsNothing((object)a))
                        a.Antwort = value;
                }
            }
        }

        /// <summary>
        /// Returns the group with this nr, or appends a new one with it, so the result is never
        /// null.
        /// </summary>
        public AntwortGruppe AntwortGruppe(string index)
        {
            AntwortGruppe ag;

            foreach (AntwortGruppe ag2 in m_gruppen)
                if (ag2.nr == index)
                    return ag2;

            ag = new AntwortGruppe();
            ag.nr = index;

            m_gruppen.Add(ag);
            return ag;
        }

    }
}
