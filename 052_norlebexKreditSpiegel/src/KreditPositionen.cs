/*
 * Supplies bank-liability and interest figures for an annual statement from the credit inventory
 * of the current document. DoSetDocument keeps that document in static fields shared by every
 * caller, so it must run before any calculation, and a later call switches all callers to the new
 * document. InitializeTemplate registers four named function templates under one keyword. Each
 * calculation casts its property provider to Jahresabschluss, takes its Stichtag, builds a
 * ZinsParam from the document's factor inventory and plans, and sums per-credit amounts, giving
 * 0.0 when no credit qualifies.
 */
using System;
using System.Data;
using System.Linq;
using System.Windows.Forms;

using teldarel.data;
using norlebex.Divers;
using Evdavik.Properties;
using Evdavik.Documents;
using Evdavik.Basics;

namespace norlebex.KreditSpiegel {
	public static class KreditPositionen
	{
		private static IDocument m_doc;
		private static KreditDoc m_kdoc;
		/*##################################################################################################*/
		internal static void DoSetDocument(IDocument doc)
		{
			m_doc = doc;
			// The document is wrapped once here; the calculations read faktoreninventar, Planungen
			// and kreditinventar through this wrapper.
			m_kdoc = new KreditDoc (doc);
		}
		/*##################################################################################################*/
		public static void InitializeTemplate(string keyword, Evdavik.Properties.ITemplateModifierSet tms) {
			// Each lambda builds a new template whenever it is invoked, pairing the property name
			// with its Config function object.
			tms.Add(keyword,
				new Evdavik.Properties.TemplateOverwrite(
					() => new Evdavik.Properties.PropertyInitializedFunctionTemplate(
						"LangfristigeBankverbindlichkeiten",
						new Config.FNLangfristigeBankverbindlichkeiten ()
					)
				),
				new Evdavik.Properties.TemplateOverwrite(
					() => new Evdavik.Properties.PropertyInitializedFunctionTemplate(
						"KurzfristigeBankverbindlichkeiten",
						new Config.FNKurzfristigeBankverbindlichkeiten ()
					)
				),
				new Evdavik.Properties.TemplateOverwrite(
					() => new Evdavik.Properties.PropertyInitializedFunctionTemplate(
						"verbindlichkeitenBankenHaftung", 
						new Config.FNverbindlichkeitenBankenHaftung()
					)
				),

				new Evdavik.Properties.TemplateOverwrite(
					() => new Evdavik.Properties.PropertyInitializedFunctionTemplate(
						"ZinsaufwendungenNonDispo",
						new Config.FNvZinsaufwendungenNonDispo()
					)
				)
			);
		}
		/*##################################################################################################*/
		internal static double KurzfristigeBankverbindlichkeiten(Evdavik.Properties.PropertyProvider j)
		{
			ZinsParam z = new ZinsParam (m_kdoc.faktoreninventar, m_kdoc.Planungen);
			Kreditinventar inv = m_kdoc.kreditinventar;
			// The provider must be a Jahresabschluss; any other type throws InvalidCastException.
			DateTime ende = ((Jahresabschluss)j).Stichtag;
			
			double summe = 0.0;
			
			// The span is one calendar year after Stichtag, which is 365 days, or 366 when it
			// includes a February 29. LangfristigeBankverbindlichkeiten uses the same span with
			// GreaterThan.
			foreach (BaseKredit k in inv.KrediteMitRestlaufzeitLessEqual(ende, ende.AddYears(1).Subtract(ende)).kredite)
			{
				// Liability credits are left out here; HaftungsBankverbindlichkeiten sums them
				// without any term filter.
				if (k.Haftungskredit == false)
				{
					summe += k.Kreditphasen.RestschuldEUR(ende, z);
				}
			}
			
			return summe;
		}
		/*##################################################################################################*/
		internal static double LangfristigeBankverbindlichkeiten(Evdavik.Properties.PropertyProvider j)
		{
			ZinsParam z = new ZinsParam (m_kdoc.faktoreninventar, m_kdoc.Planungen);
			Kreditinventar inv = m_kdoc.kreditinventar;
			DateTime ende = ((Jahresabschluss)j).Stichtag;
			
			double summe = 0.0;
			
			foreach (BaseKredit k in inv.KrediteMitRestlaufzeitGreaterThan(ende, ende.AddYears(1).Subtract(ende)).kredite)
			{
				if (k.Haftungskredit == false)
				{
					summe += k.Kreditphasen.RestschuldEUR(ende, z);
				}
			}
			
			return summe;
		}
		
		/*##################################################################################################*/
		internal static double HaftungsBankverbindlichkeiten(Evdavik.Properties.PropertyProvider j)
		{
			ZinsParam z = new ZinsParam(m_kdoc.faktoreninventar, m_kdoc.Planungen);
			Kreditinventar inv = m_kdoc.kreditinventar;
			DateTime ende = ((Jahresabschluss)j).Stichtag;
			DateTime anfang = ZinsParam.EndDatumToAnfangsDatum(ende);
			
			return inv.kredite.Where(x => x.Haftungskredit).Sum(x => x.Kreditphasen.RestschuldEUR(ende, z));

		}

		/*##################################################################################################*/
		internal static double ZinsaufwendungenNonDispo(Evdavik.Properties.PropertyProvider j)
		{
			ZinsParam z = new ZinsParam (m_kdoc.faktoreninventar, m_kdoc.Planungen);
			Kreditinventar inv = m_kdoc.kreditinventar;
			DateTime ende = ((Jahresabschluss)j).Stichtag;
			DateTime anfang = ZinsParam.EndDatumToAnfangsDatum(ende);
			Divers.Interval interval = new norlebex.Divers.Interval(anfang, 1, 0, 0, false);

			double summe = 0.0;

			// Interest is taken over the interval that begins at the derived start date and is
			// summed for non-dispo credits only.
			foreach (BaseKredit k in inv.NichtDispoKredite.kredite)
			{
				summe += k.Kreditphasen.ZinsaufwandEUR(interval, z);
			}
			
			return summe;
		}
		
	}
}
