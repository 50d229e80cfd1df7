/*
 * Keeps the holding's list of subsidiaries and the risk-factor references between them, and loads
 * the subsidiary documents on demand. Any change to the list drops the cache of loaded documents.
 * Outside XML reading, a change also brings the risk-factor references in line with the
 * subsidiaries that have a file name. Ids come from the NextId counter, both when the list adds a
 * new row and when read entries lack one.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using norlebex.Risikofaktor;
using Evdavik.Documents;
using Evdavik.Services;
using Evdavik.TimeSeries;
using System.IO;

namespace norlebex.Holding
{
    // ----------------------------------------------------------------
    public class HoldingData
    {
        /// <summary>
        /// Set while the XML setter fills the list, so the Add calls there do not refresh the
        /// references one by one.
        /// </summary>
        bool _initializeFromXML = false;

        public int NextId { get; set; }

        [XmlIgnore]
        public readonly BindingList<ConfigItem> affiliates = new BindingList<ConfigItem>();
        [XmlIgnore]
        public readonly RFReferences Risikofaktoren;
        public HoldingData()
        {
            affiliates.ListChanged += new ListChangedEventHandler(affiliates_ListChanged);
            affiliates.AddingNew += affiliates_AddingNew;
            Risikofaktoren = new RFReferences();
        }

        IDocument[] m_cache;

        void affiliates_AddingNew(object sender, AddingNewEventArgs e)
        {
            m_cache = null;
            // A row added through the binding list gets the next id; with NextId 4 it gets 5.
            e.NewObject = new ConfigItem() { id = ++NextId };
        }

        void affiliates_ListChanged(object sender, ListChangedEventArgs e)
        {
            m_cache = null;
            if (_initializeFromXML) return;
            RefreshRisikofaktoren();
        }

        void RefreshRisikofaktoren()
        {
            // Only subsidiaries with a file name count. References to any other id are dropped,
            // and every system-defined risk factor is requested for each counted subsidiary.
            var filled = from a in affiliates where !string.IsNullOrEmpty(a.Filename) select a;
            foreach (var target in Risikofaktoren.GetTargets())
            {
                if (!filled.Any(a => a.id == target.affiliate))
                {
                    Risikofaktoren.RemoveTarget(target);
                }
            }
            foreach (var item in filled)
            {
                foreach (var rf in RFSetup.Configuration.definitions.AllSystemdefined)
                {
                    Risikofaktoren.GetSource(new RFRef { affiliate = item.id, rfid = rf.ID });
                }
            }
        }

        [XmlElement("Affiliate")]
        public ConfigItem[] _Affiliates_
        {
            get { return affiliates.ToArray(); }
            set
            {
                _initializeFromXML = true;
                m_cache = null;
                affiliates.Clear();
                if (value != null)
                {
                    foreach (var item in value)
                    {
                        // Entries read with id 0 get the next counter value.
                        if (item.id == 0)
                        {
                            item.id = ++NextId;
                        }
                        affiliates.Add(item);
                    }
                }
                _initializeFromXML = false;
            }
        }

        [XmlArray("Risikofaktoren")]
        public RFReference[] _References_
        {
            get { return Risikofaktoren.ToArray(); }
            set
            {
                // Replaces all references with the ones read.
                Risikofaktoren.Clear();
                if (value != null)
                    foreach (var item in value)
                    {
                        Risikofaktoren.Add(item);
                    }
            }
        }

        /// <summary>
        /// Returns one document per subsidiary in list order and keeps the array until the list
        /// changes.
        /// </summary>
        public IDocument[] Load()
        {
            if (m_cache != null)
            {
                return m_cache;
            }
            List<IDocument> ret = new List<IDocument>();
            foreach (var item in affiliates)
            {
                ret.Add(LoadAffiliate(item.Filename));
            }
            m_cache = ret.ToArray();
            return m_cache;
        }

        /// <summary>Reads a subsidiary's document; a file that is none gives the reading error File → Open gives.</summary>
        public static IDocument LoadAffiliate(string filename)
        {
            XMLBasedDocument affiliate = new XMLBasedDocument(Gouvernour.Template);
            // Any IOException passes through unchanged; any other failure is wrapped in one that
            // names the file.
            try
            {
                using (FileStream fs = new FileStream(filename, System.IO.FileMode.Open))
                {
                    affiliate.Load(fs, "Filename");
                    affiliate.LoadData();
                }
            }
            catch (Exception ex) when (!(ex is IOException)) { throw new IOException(string.Format("Lesefehler in Datei {0}", filename), ex); }
            return affiliate;
        }

        public HashSet<string> RFNames()
        {
            // The set ignores case, so factor IDs that differ only in case appear once.
            var ret = new HashSet<string>(StringComparer.InvariantCultureIgnoreCase);
            foreach (var item in RFSetup.Configuration.definitions.AllSystemdefined)
            {
                ret.Add(item.ID);
            }

            foreach (var doc in Load())
            {
                foreach (var item in doc.RFUserdefined().udfaktoren)
                {
                    ret.Add(item.ID);
                }
            }

            return ret;
        }
    }
}
