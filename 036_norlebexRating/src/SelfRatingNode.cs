/*
 * Edits the document's self-rating in a form. ToForm and FromForm copy the four scores between the
 * form and the SelfRatingData stored under RAPRO.Selfrating. Both directions mirror the value as 5
 * minus the score.
 */
using System;

using System.Windows.Forms;

using Evdavik.Nodes;

using Evdavik.Infrastructure.Attributes;
using Evdavik.Documents;

namespace norlebex.Rating
{
	[NodeAttribute("SelfRating", "Selbsteinschätzung")]
	public class SelfRatingNode : FormNode
	{
		protected SelfRating m_form;
		protected SafeWrap<SelfRatingData> m_srd;

		public override Control control()
		{
			return m_form;
		}

		public SelfRatingNode() : base()
		{
			m_form = new SelfRating();
		}

		protected override void OnSetDocument()
		{
			base.OnSetDocument();
			// Both ToForm and FromForm use m_srd, so they must run only after a document has been
			// set.
			m_srd = new SafeWrap<SelfRatingData>(m_document, "RAPRO.Selfrating");
		}

		public override void ToForm()
		{
			// A stored score of 1 shows as 4, and 4 shows as 1. NaN scores leave their control
			// untouched. The risk value is read through the clamped risiko15 getter, so a stored 9
			// shows as 0.
			if (!Double.IsNaN(m_srd.Content.erfolgspotentiale) )	m_form.Erfolgspotentialrating.Value = 5 - (int)Math.Round(m_srd.Content.erfolgspotentiale);
			if (!Double.IsNaN(m_srd.Content.bankbeziehung) )	    m_form.Bankenrating.Value           = 5 - (int)Math.Round(m_srd.Content.bankbeziehung);
			if (!Double.IsNaN(m_srd.Content.branchen) )             m_form.Branchenrating.Value         = 5 - (int)Math.Round(m_srd.Content.branchen);
			if (!Double.IsNaN(m_srd.Content.risiko15))				m_form.Risiken.Value                = 5 - (int)Math.Round(m_srd.Content.risiko15);
		}

		public override void FromForm()
		{
			// This reverses the mirroring in ToForm: a control value of 4 stores 1. Every score is
			// overwritten, including scores that were NaN before.
			m_srd.Content.erfolgspotentiale = 5 - m_form.Erfolgspotentialrating.Value;
			m_srd.Content.bankbeziehung     = 5 - m_form.Bankenrating.Value;
			m_srd.Content.branchen          = 5 - m_form.Branchenrating.Value;
			m_srd.Content.risiko15          = 5 - m_form.Risiken.Value;
		}
	}
}
