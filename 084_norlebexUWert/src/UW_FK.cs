/*
 * Abstract base for company-value methods that fixes its inputs when it is built: the document,
 * one simulated alternative, the valuation parameters, the plan statements, the last actual
 * statement and that year's equity. The ratio methods divide the Unternehmenswert() result by
 * figures of that last actual year. Both constructors fill the same fields; the second looks up
 * the simulated alternative from a mix index through the document.
 */
using System;
using System.Xml.Serialization;
using Investigator;
// using Evdavik.Activity;
using Evdavik.Aggr;
using Evdavik.Basics;
using Evdavik.DropZone;
using Evdavik.Documents;
// using Evdavik.Security;
using Evdavik.Sim;
// using Evdavik.SimBody;
// using Evdavik.SimFoundation;
// using Evdavik.Xml;
// using norlebex.Basics;
// using norlebex.UProfil.Data;
using teldarel.data;
using norlebex.gesamtrating;

namespace norlebex.UWert
{
	/// <summary>
	/// norlebex-Standardmodell - norlebex.UW Unternehmenswertberechnung
	/// </summary>
	public abstract class UW_FK : UnternehmenswertMethode
	{
		protected readonly IDocument m_doc;
		protected XRisikomengen m_ekb = null;

		protected readonly Jahresabschluss m_istjahr;
		protected readonly double eigenkapital;
		private readonly IJahresabschluesse m_planungen;

		private readonly UnternehmenswertParameter m_uw;

		public readonly SimResultAlternative m_sra;

		public UW_FK(UWDocument doc, SimResultAlternative sra)
		{
			m_doc = doc?.doc ?? throw new ArgumentNullException(nameof(doc));
			m_sra = sra ?? throw new ArgumentNullException(nameof(sra));
			m_uw = doc.UWParameter;
			m_planungen = doc.Planungen;
			m_istjahr = doc.Jahresabschluesse.letzter();
			eigenkapital = doc.acc_eigenkapital[m_istjahr];
		}

		public UW_FK(UWDocument doc, int mix)
        {
			m_doc = doc.doc;
			m_sra = doc.SimResultAlternative(mix);
			m_uw = doc.UWParameter;
			m_planungen = doc.Planungen;
			m_istjahr = doc.Jahresabschluesse.letzter();
			eigenkapital = doc.acc_eigenkapital[m_istjahr];
		}

		public double KursBuchWertVerhaeltnis()
        {
			// Returns 0 unless both the value and equity are positive. Example: a value of 200 and
			// equity of 50 give 4.
			if (Unternehmenswert() <= 0 | eigenkapital <= 0)
				return 0;
			return Unternehmenswert() / eigenkapital;
        }

		public double KursGewinnVerhaeltnis()
        {
			// Uses the same guard on the last year's net income. Example: a value of 300 and
			// income of 25 give 12.
			if (Unternehmenswert() <= 0 | m_istjahr["Jahresueberschuss"] <= 0)
				return 0;
			return Unternehmenswert() / m_istjahr["Jahresueberschuss"];
        }

		public double TobinQ()
        {
			return (Unternehmenswert() + m_istjahr["fremdkapital"]) / m_istjahr["BilanzsummePassiv"];
        }

		/// <summary>
		/// Reads m_ekb, which starts null, so m_ekb must be assigned before EKB is read.
		/// </summary>
		public Risikomengen EKB => m_ekb.EKB;
		protected IJahresabschluesse Planungen => m_planungen;

		public UnternehmenswertParameter u => m_uw;
		public UnternehmenswertParameter UWParameter => m_uw;
 		}
}
