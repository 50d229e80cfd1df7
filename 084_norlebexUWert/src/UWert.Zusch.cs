/*
 * Risk-premium valuation whose single constant discount factor is derived from a certainty
 * equivalent of the period-0 after-tax payment. Without a simulated alternative the factor stays
 * null.
 */
using Evdavik.Documents;
// using norlebex.UProfil.Data;
using Evdavik.Aggr;
using teldarel.data;

namespace norlebex.UWert
{
	public class UWZuschlagSAQDiskont : UWRisikozuschlag
	{
		#region private and protected fields
		private IDiskont m_SAQDiskont = null;	
		#endregion
		public UWZuschlagSAQDiskont(UWDocument doc, SimResultAlternative ms) : base(doc, ms) 
		{
			SAQWACC sqWacc = new SAQWACC(u, m_ekb, doc.doc);
			if (m_sra.Simulated)
			{
				// Zahlung
				double dUEZahlung = Ergebnisbezug.Create(doc.UWParameter, ms).ZahlungNachSteuer(0);
				double dErlösTV = ((Evdavik.DropZone.Summary)m_sra.Result("umsatz", 0)).mw;

				//Barwert Dividende
				m_SAQDiskont = new DiskontConstant(dUEZahlung * DiskontFKK.CreateDiskont(u.FKK(), Planungen.ToArray()).EinzelDiskontFaktor(0, 0) / sqWacc.SEquivalence(dUEZahlung,sqWacc.SEAbschlag(dUEZahlung, dErlösTV, 0)));
			}
		}

		public override IDiskont Diskontsatz()
		{
			return m_SAQDiskont;
		}
	}
}
