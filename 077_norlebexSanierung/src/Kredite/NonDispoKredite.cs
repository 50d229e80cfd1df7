/*
 * Supplies computed bank liability totals to document templates. For each of three configuration
 * entries whose content attribute is "extern", InitNonDispoBankverbindlichkeiten yields a template
 * overwrite whose property delegate points at a method of one shared NonDispoKredite instance.
 * SetCurrentDocument ties that instance to a document, and OnDocumentChanged then rewraps the
 * credit inventory, risk-factor inventory and planned annual statements that the three sums read.
 * Each sum adds the EUR residual debt at the statement's reporting date over a filtered set of
 * credits.
 */
using System;
using System.Linq;
using System.Diagnostics.CodeAnalysis;
using System.Windows.Forms;
using teldarel.data;
using static teldarel.data.JAConfig;
using Evdavik.BaseData;
using Evdavik.Documents;
using Evdavik.Properties;
using norlebex.KreditSpiegel;
using norlebex.Risikofaktor;
using Evdavik;
using Evdavik.Controls;
// using norlebex.Sanierung.Data;


namespace norlebex.Sanierung.Kredite
{
	public class NonDispoKredite
	{
		/// <summary>
		/// Document shared by all callers; OnDocumentChanged reads this field rather than its
		/// sender argument.
		/// </summary>
		protected static IDocumentInformation cd = null;
		/// <summary>
		/// Wrapped data sources, replaced on every document change; the sums read them, so a
		/// document with content must be registered before a template evaluates a sum.
		/// </summary>
		protected SafeWrap<Kreditinventar> ki = null;
		protected static NonDispoKredite ndk = null;

		protected SafeWrap<Jahresabschluesse> pl = null;
		protected SafeWrap<Faktoreninventar> rfi;


		/// <summary>
		/// Registriert Vorlagenänderungen für die Inanspruchnahmewerte von Nicht-Dispo-Krediten
		/// </summary>
		/// <param name="cd">Der Ursprung der Inanspruchnahmewerte</param>
		/// <param name="dtable">Dazugehöriger Konfigurationsdatensatz</param>
		/// <returns>Properties zum ersetzen im Template</returns>
		public static System.Collections.Generic.IEnumerable<ITemplateModifier> InitNonDispoBankverbindlichkeiten( IDocumentInformation cd, DataSection dtable)
		{
			// Runs lazily as an iterator: the singleton is created and the document registered
			// only when enumeration reaches a block whose entry is extern.
			JAData ndkprop = dtable["langfristigeBankverbindlichkeiten"];
			if (ndkprop.attribute("content") == "extern")
			{
				// NonDispoKredit Singleton initialisieren
				if (ndk == null)
				{
					// Initialisiere neue NonDispoKredite
					ndk = new NonDispoKredite();
				}
				// document registrieren
				if (cd != null)
					SetCurrentDocument(cd);

				// Copied into its own local because ndkprop is reassigned below, and a lambda
				// capturing ndkprop here would apply a later entry's settings.
				JAData langprop = ndkprop;
				yield return new TemplateOverwrite(() =>
				{
					// ndk is read when the template builds the property, not when the overwrite is
					// yielded.
					PropertyDelegateTemplate ret = new PropertyDelegateTemplate("langfristigeBankverbindlichkeiten", ndk.LangfristigeBankverbindlichkeiten);
					langprop.ToTemplate(ret);
					return ret;
				});
			}

			ndkprop = dtable["kurzfristigeBankverbindlichkeiten"];
			if (ndkprop.attribute("content") == "extern")
			{
				// NonDispoKredit Singleton initialisieren
				if (ndk == null)
				{
					// Initialisiere neue NonDispoKredite
					ndk = new NonDispoKredite();
				}
				// document registrieren
				if (cd != null)
					SetCurrentDocument(cd);

				JAData kurzprop = ndkprop;
				yield return new TemplateOverwrite(() =>
				{
					PropertyDelegateTemplate ret = new PropertyDelegateTemplate("kurzfristigeBankverbindlichkeiten", ndk.KurzfristigeBankverbindlichkeiten);
					kurzprop.ToTemplate(ret);
					return ret;
				});
			}

			ndkprop = dtable["verbindlichkeitenBankenHaftung"];
			if (ndkprop.attribute("content") == "extern")
			{
				// NonDispoKredit Singleton initialisieren
				if (ndk == null)
				{
					// Initialisiere neue NonDispoKredite
					ndk = new NonDispoKredite();
				}
				// document registrieren
				if (cd != null)
					SetCurrentDocument(cd);

				yield return new TemplateOverwrite(() =>
				{
					PropertyDelegateTemplate ret = new PropertyDelegateTemplate("verbindlichkeitenBankenHaftung", ndk.HaftungsBankverbindlichkeiten);
					ndkprop.ToTemplate(ret);
					return ret;
				});
			}

		}

		/// <summary>
		/// Sums non-liability credits whose remaining term is at most one year; the cast requires j
		/// to be a Jahresabschluss.
		/// </summary>
		protected double KurzfristigeBankverbindlichkeiten(PropertyProvider j)
		{
			ZinsParam zp = new ZinsParam( rfi.Content, pl.Content );
			DateTime stag = ((Jahresabschluss)j).Stichtag;
			double ret = 0.0;
			// The one-year span is measured by calendar, so it is 365 or 366 days depending on the
			// year that follows the reporting date.
			foreach (BaseKredit bk in ki.Content.KrediteMitRestlaufzeitLessEqual(stag, stag.AddYears(1).Subtract(stag)).kredite
				.Where(x => !x.Haftungskredit))
			{
				ret += bk.Kreditphasen.RestschuldEUR(stag, zp);
			}
			return ret;
		}

		/// <summary>
		/// Counterpart for remaining terms longer than the same one-year span, again without
		/// liability credits.
		/// </summary>
		protected double LangfristigeBankverbindlichkeiten(PropertyProvider j)
		{
			ZinsParam zp = new ZinsParam( rfi.Content, pl.Content );
			DateTime stag = ((Jahresabschluss)j).Stichtag;
			double ret = 0.0;

			foreach (BaseKredit bk in ki.Content.KrediteMitRestlaufzeitGreaterThan(stag, stag.AddYears(1).Subtract(stag)).kredite
				.Where(x => !x.Haftungskredit))
			{
				ret += bk.Kreditphasen.RestschuldEUR(stag, zp);
			}
			return ret;
		}

		/// <summary>
		/// Counts only liability credits among the non-dispo credits, with no term filter.
		/// </summary>
		protected double HaftungsBankverbindlichkeiten(PropertyProvider j)
		{
			ZinsParam zp = new ZinsParam( rfi.Content, pl.Content );
			DateTime stag = ((Jahresabschluss)j).Stichtag;
			double ret = 0.0;

			foreach (BaseKredit bk in ki.Content.NichtDispoKredite.kredite
				.Where(x => x.Haftungskredit))
			{
				ret += bk.Kreditphasen.RestschuldEUR(stag, zp);
			}
			return ret;
		}

		protected void OnDocumentChanged(IDocumentInformation sender)
		{
			IDocument doc = cd.Document;
			ki = KS.Kredite.Wrap( doc );
			rfi = RF.RFI.Wrap( doc );
			pl = JA.PLANJAHRESABSCHLUESSE.Wrap( doc );
		}

		/// <summary>
		/// The handler is removed from the previous document and registered at most once on the
		/// new one, so the rewrap runs once per change.
		/// </summary>
		public static void SetCurrentDocument(IDocumentInformation CurrentDocument)
		{
			if (cd != null && ndk != null)
				cd.DocumentChanged -= new DocumentChangedHandler(ndk.OnDocumentChanged);
			cd = CurrentDocument;

			if (cd != null && ndk != null)
			{
				// Rewraps at once only when a document is loaded; otherwise the wraps are filled
				// by the first change event.
				if (cd.Document != null)
					ndk.OnDocumentChanged(cd);
				cd.DocumentChanged -= new DocumentChangedHandler(ndk.OnDocumentChanged);
				cd.DocumentChanged += new DocumentChangedHandler(ndk.OnDocumentChanged);
			}
		}
	}
}
