/*
 * Connects the success-potential questionnaire to the host application. It registers the document
 * member and its merge group, supplies the navigator root node, and creates a fresh data object
 * bound to the question catalogue. After a document loads, it fills in default weights and
 * converts answers kept in the older quickcheck member. The catalogue is read through QCDefinition
 * under the same key the ConfigFile attribute declares.
 */
using teldarel.data;
using teldarel.data.erfolgspotentiale;
using teldarel.data.erfolgspotentiale.definition;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Services;
//using Evdavik.Support;
using System;
using System.Windows.Forms;

namespace norlebex.EP
{
    [ConfigFile("TELDAREL.EP", "Erfolgspotentiale-Fragenkatalog", typeof(Quickcheck))]

    [Extension("EP", "TELDAREL-Erfolgspotentiale")]
    public class EPExtension : Extension
    {
        /// <summary>
        /// Merge group for this extension's member; its MergeID is passed to the overwrite merger
        /// in the constructor.
        /// </summary>
        public static readonly MergerGroup UProfilMergerGroup = MergerGroup.Register("UProfil", "Unternehmensprofil");

        public EPExtension()
        {
            m_DisplayName = "TELDAREL Erfolgspotentiale";

            var n = UP.EP.DefaultSpecification("erfolgspotentiale", new DefaultOverwriteMerger(UP.EP, "Erfolgspotentiale", UProfilMergerGroup.MergeID));
            // Documents may still hold a "quickcheck" member of the earlier type; declaring it
            // here lets AfterLoadData read it and convert it.
            n.AddBackwardCompatibleMember(new ObsoleteMemberSpecification("quickcheck", typeof(teldarel.data.quickcheck.Quickcheck)) { ExternalName = "quickcheck" });
            base.AddSpecification(n);

            base.SetService(ExtensionExtension.RootNodesKey, new Func<IDocument, DocumentContext, System.Windows.Forms.TreeNode[]>(GetRootNodes));
        }



        public override void AfterLoadData(DocExtension de)
        {
            var n = de.GetMember(UP.EP.Name);
            Erfolgspotential ep = (Erfolgspotential)(n.DataObject);
            // Exactly three weights are expected; a missing array or one of another length is
            // replaced by 0, 1, 3.
            if (ep.EPGewichte == null || ep.EPGewichte.Length != 3) ep.EPGewichte = new float[] { 0F, 1F, 3F };
            ep.SetDefinition(QCDefinition);
            if (n.BackwardCompatibleMember != null)
            {
                n = n.BackwardCompatibleMember["quickcheck"];
                var qc = n.DataObject as teldarel.data.quickcheck.Quickcheck;
                if (qc != null)
                {
                    foreach (teldarel.data.quickcheck.Perspektive p in qc.perspektiven)
                        foreach (teldarel.data.quickcheck.antwort a in p.antworten)
                        {
                            // The old weighting is stored as text, and int.Parse throws on
                            // anything non-numeric. The old answer value is mapped to an option
                            // index through the catalogue.
                            ep.set_wichtung(a.nr, int.Parse(a.wichtung));
                            ep.set_antwort(a.nr, QCDefinition.ResultToOption(a.nr, a.answer));
                        }
                    // Clearing the old object leaves only the converted data in the new member.
                    n.DataObject = null;
                }
            }
            

        }

        public override object CreateDataObject(IWritableDocument doc, IDocumentMemberSpecification m)
        {
            // Only the EP member gets an object; any other member yields null.
            if (m.MemberName != UP.EP.Name) return null;
            var r = new Erfolgspotential();
            r.SetDefinition(QCDefinition);
            return r;
        }

        private TreeNode[] GetRootNodes(IDocument doc, DocumentContext context) => new TreeNode[]{
            new ErfolgspotentialeNode()
        };

        /// <summary>
        /// Evaluated on every access, so each call looks the definition up in the catalogue again.
        /// </summary>
        public static Quickcheck QCDefinition => Central.Instance.Catalog().Get<Quickcheck>("TELDAREL.EP");
    }
}
