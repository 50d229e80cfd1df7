/*
 * Plugs into document computation as a double-valued member whose evaluation locks the phases of
 * every credit in the document's inventory, using the document's interest parameters. SetDocument
 * must run first, because it sets both fields that Lock reads.
 */
using Evdavik;
using Evdavik.Algebra;
// using Evdavik.Base;
using Evdavik.Documents;
using Evdavik.Infrastructure;
// using rtm.Controls;
// using rtm.Extension;
// using rtm.Summary;

namespace norlebex.KreditSpiegel
{
	public class LockComputation : IComputedMember<double>
	{
		FastWrap<Kreditinventar> kreditinventar;
		IDocument m_doc;

		public double Lock()
		{
			kreditinventar.Content.LockPhasen(new KreditDoc(m_doc).ZinsParam());
            // NaN is always returned, because the value only serves to trigger the locking side
            // effect.
            return double.NaN;
		}

        public void SetDocument(IDocument doc)
        {
            m_doc = doc;
            // The wrapped inventory is bound to this document, so a later SetDocument call
            // replaces both fields together.
            kreditinventar = KS.Kredite.Wrap(doc);
        }

        double IComputedMember<double>.Compute()
        {
            return Lock();
        }
    } // LockComputation
}
