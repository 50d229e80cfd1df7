/*
 * Registers two document extensions and the storage of run findings. ACExtension declares the
 * ACParam and findings members; after a document loads, it copies the non-zero values of ACParam
 * into the Prozesse entries of the member fetched through JA.PLANPARAMETER, then clears ACParam.
 * FindingsSpecification gives XML-based documents a chunk that reads findings in two passes and
 * writes them in full or empty, depending on a file-handling setting. CorrelationExtension only
 * declares its request member.
 */
using Evdavik.Aggr;
using Evdavik.Documents;
using System.Xml;
using System.Xml.Serialization;
using Evdavik;
using Evdavik.BasicApp;
using Evdavik.Infrastructure.Attributes;
using teldarel.data;
using norlebex.Jitter;
// using Evdavik.Aggr.Plananpassungen;

namespace teldarel.uprofil.data
{
    [Extension("AC", "Intertemporale Parameter")]
    public class ACExtension : Extension
    {

        public ACExtension()
            : base()
        {
            this.AddSpecification(SimResult.AC.DefaultSpecification("ACParam", new DefaultOverwriteMerger(SimResult.AC, "Abbruchbedingung/KapInterval", null)));
            // the findings of the last run, read by the valuations (084 UWDocument) and written after a run
            this.AddSpecification(new FindingsSpecification());
            this.m_DisplayName = "TELDAREL AC";
        }
        /// <summary>
        /// Kopiert Werte aus den AC-Parametern in die Prozesse der Planparameter.
        /// </summary>
        public override void AfterLoadData(DocExtension extension)
        {
            base.AfterLoadData(extension);

            var acparammbr = extension.GetMember(SimResult.AC.ID);
            var acparam = (ACParam)acparammbr.DataObject;
            // Prozesse is created when missing, so CopyValue always has a collection to write
            // into.
            if (!acparam.IsEmpty)
            {
                var jitters = acparammbr.Document.Get(teldarel.data.JA.PLANPARAMETER);
                if (jitters.Prozesse == null)
                    jitters.Prozesse = new ARProcesse();

                // InnerUmsatz feeds both the "menge" and the "preis" entries.
                CopyValue(acparam.InnerUmsatz, jitters.Prozesse, Evdavik.Properties.StringID<Fluct>.Create("menge"));
                CopyValue(acparam.InnerUmsatz, jitters.Prozesse, Evdavik.Properties.StringID<Fluct>.Create("preis"));
                CopyValue(acparam.InnerMaterial, jitters.Prozesse, Evdavik.Properties.StringID<Fluct>.Create("material"));
                CopyValue(acparam.InnerPersonal, jitters.Prozesse, Evdavik.Properties.StringID<Fluct>.Create("personal"));
                CopyValue(acparam.InnerSonstiges, jitters.Prozesse, Evdavik.Properties.StringID<Fluct>.Create("sonstiges"));
            }
            // Cleared whether or not anything was copied, so the values are applied only once per
            // load.
            acparam.Clear();
        }

        private void CopyValue(double? value, ARProcesse processe, Evdavik.Properties.StringID<Fluct> schwankung)
        {
            // Null and 0 both leave the entry untouched; an existing entry gets only its A1
            // changed, and a missing entry is created with the name and A1.
            if (value != null && value != 0)
            {
                if (processe.ContainsKey(schwankung))
                    processe[schwankung].A1 = value.Value;
                else
                    processe[schwankung] = new ARParameter { name = schwankung, A1 = value.Value };
            }
        }

    }

    /// <summary>
    /// The findings are written by the document's serializer (with the file option SaveSimResults off, empty ones); their
    /// results are read through Findings.XmlToResults, as the serializer cannot read their histograms back.
    /// </summary>
    class FindingsSpecification : MemberSpecification<Evdavik.Sim.Findings>
    {
        public FindingsSpecification() : base(SimResult.Findings) { }

        public override IDocumentMember CreateMember(IWritableDocument doc)
        {
            // Documents that are not XML-based get the default member.
            if (!(doc is XMLBasedDocument xdoc))
                return base.CreateMember(doc);
            var m = new Item(xdoc, this);
            // Adding the item to Chunks lets the document read and write it with its other XML
            // parts.
            xdoc.Chunks.Add(m);
            return m;
        }

        class Item : XMLBasedDocument.XmlDocDataItem
        {
            public Item(XMLBasedDocument doc, IDocumentMemberSpecification spec) : base(doc, spec) { }

            protected override void XmlToObject(XmlElement xml)
            {
                // A deep clone keeps the result nodes in the original element, which XmlToResults
                // reads afterwards; only direct "result" children are removed before the standard
                // deserialization.
                var plain = (XmlElement)xml.CloneNode(true);
                foreach (XmlNode r in plain.SelectNodes("result"))
                    plain.RemoveChild(r);
                base.XmlToObject(plain);
                (m_dataobject as Evdavik.Sim.Findings)?.XmlToResults(xml);
            }

            protected override void ObjectToXML(XmlElement xml)
            {
                // The full findings are written unless SaveSimResults is explicitly false; missing
                // settings or options also give the full output.
                if (Central.Instance.Get<ISettings>(Sole.Settings).Get<FileHandlingOptions>(FileHandlingOptions.DefaultSettingsName)?.SaveSimResults != false)
                    base.ObjectToXML(xml);
                else
                    XmlConverter.ObjectToXML(new Evdavik.Sim.Findings(), xml);
            }
        }
    }

    [Extension("CorrelationMeasure", "Korrelationsmessung")]
    public class CorrelationExtension : Extension
    {
        public CorrelationExtension() 
            : base()
        {
            this.AddSpecification(SimResult.Correlation.DefaultSpecification("CorrelationRequest"));
            this.m_DisplayName = "Korrelationsmessung";
        }
    }
}
