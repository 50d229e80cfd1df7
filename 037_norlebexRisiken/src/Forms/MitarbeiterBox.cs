/*
 * A text box that suggests person names from the document's employee list and adds whatever text
 * is entered to that list once it passes validation. SetDocument must be called first; before
 * that, validation adds nothing.
 */
using System;
using System.Collections.Generic;
using System.Linq;

using Evdavik.Aggr;
using Evdavik.Basics;
using Evdavik.Documents;

namespace norlebex.Risiken.Forms
{
	/// <summary>
	/// Eingabefeld Person mit Auto-vervollstaendigung
	/// </summary>
	public class MitarbeiterBox : System.Windows.Forms.TextBox
	{
		protected FastWrap<teldarel.common.Mitarbeiter> m_mitarbeiter;

		///<summary>Construct instance</summary>
		public MitarbeiterBox()
		{
			this.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Suggest;
			this.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.CustomSource;
		}
		///<summary>Set Document</summary>
		public void SetDocument( Evdavik.Documents.IDocument doc )
		{
			m_mitarbeiter = Allg.MITARBEITER.Wrap( doc );
			this.AutoCompleteCustomSource.Clear();
			// Null names are filtered out before the suggestions are filled.
			this.AutoCompleteCustomSource.AddRange(m_mitarbeiter.Content.NameList.Where( (string n) => n != null ).ToArray() );
		}

		// evaluate
		protected override void OnValidated(EventArgs e)
		{
			base.OnValidated (e);
			// The suggestion list is not refreshed here, so a newly added name only appears after
			// the next SetDocument.
			if( m_mitarbeiter != null ) m_mitarbeiter.Content.add( this.Text );
		}
	}
}
