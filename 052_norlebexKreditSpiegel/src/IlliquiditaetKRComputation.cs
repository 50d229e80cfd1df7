/*
 * Computed member that builds an IlliquiditaetKreditrahmen from the document's
 * KreditrahmenParameter. SetDocument must run before Compute, since kp stays null until then.
 */
namespace norlebex.KreditSpiegel {
    public class IlliquiditaetKRComputation : Evdavik.Documents.IComputedMember<Evdavik.Sim.Conditions.AbstractIllquiditaet> {
        private Evdavik.Documents.FastWrap<KreditrahmenParameter> kp;

        public IlliquiditaetKRComputation() {
        }

        public Evdavik.Sim.Conditions.AbstractIllquiditaet Illiquidiaet() {
            return new IlliquiditaetKreditrahmen(kp.Content);
        }

        public void SetDocument(Evdavik.Documents.IDocument doc) {
            kp = KS.KreditrahmenParameter.Wrap((Evdavik.Documents.IDoc)doc);
        }

        /// <summary>
        /// The explicit interface implementation only forwards to Illiquidiaet, so each Compute
        /// call creates a new object.
        /// </summary>
        Evdavik.Sim.Conditions.AbstractIllquiditaet Evdavik.Documents.IComputedMember<Evdavik.Sim.Conditions.AbstractIllquiditaet>.Compute() {
            return Illiquidiaet();
        }
    }
}
