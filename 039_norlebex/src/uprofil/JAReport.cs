/*
 * Builds the report "Jahresabschlüsse und Planung". SetData reads the interest rate, measures,
 * residual cost and normalizer modifications, plus expected-value measures and risks, from the
 * document. It groups them into up to two modification lists, which are added as versions after
 * the unmodified "Originalplanung". ReportJahresabschlussKonfiguration turns each version into a
 * modified plan sequence and hangs it under the actual accounts. Every later version's years are
 * compared against those of the first.
 */
namespace norlebex.uprofil
{
	using System.Collections.Generic;
	using System.Linq;

	using Doc	= Evdavik.Aggr.RDoc;

	using Evdavik;
	using Evdavik.Aggr;
	using Evdavik.Render;
	using static Evdavik.Central;
	using Evdavik.Services;
	//using Evdavik.Document;
	using Evdavik.Documents;
	using Evdavik.Properties;
	using Evdavik.Infrastructure.Attributes;

	using teldarel.data;
	using teldarel.MJPlanung;
	using Evdavik.BaseCtrl;
	using Evdavik.BasicApp;

	[Report ("JAKomplett","Jahresabschlüsse und Planung")]
	public class JAReport : Paragraph
	{
		protected Jahresabschluss m_jahr;

		public JAReport()
		{ 
			this.Add(new RenderIstJahresabschluss(true,true));
		}

		public override void SetData(Paragraph ri)
		{
			var report = new ReportJahresabschlussKonfiguration();

			// Each lookup is cast explicitly: a missing member stays null, while a member of
			// another type throws InvalidCastException.
			var zinssatz			= (IPeriodModification) Document[norlebex.Massnahmen.MN.MASSNAHMENZINSSATZ.Name];
			var statischemassnahmen	= (IPeriodModification) Document[norlebex.Massnahmen.MN.MASSNAHMENMODIFIKATION.Name];
			var restkosten			= (IPeriodModification) Document[norlebex.Massnahmen.MN.MASSNAHMENRESTKOSTEN.Name];
			var normalizer			= (IPeriodModification) Document[norlebex.Massnahmen.MN.MASSNAHMENNORMALIZER.Name];

			var erwartungmassnahmen	= (IPeriodModification) Document["VC.DREIECK.ERWARTUNGSWERT"];
			var erwartungrm			= Document.AoRisikenErwartungswert();

			var t					= Central.Instance.Translator();
			
			if(statischemassnahmen != null)
			{
				var statisch			= new ModificationList(t["Statische Massnahmen"]);

				if(zinssatz != null)
				{
					statisch.Add(zinssatz);
				}

				statisch.Add(statischemassnahmen);

				if(restkosten != null)
				{
					statisch.Add(restkosten,0,0);
				}

				if(normalizer != null)
					statisch.Add(normalizer);

				// A list that ends up empty is not added as a version.
				if(!statisch.IsEmpty())
				{
					report.AddVersion(statisch);
				}
			}

			// The "Alle Massnahmen" version requires the expected-value measures. The other
			// modifications join it only if present, in the order interest, static measures,
			// residual costs, expected measures, risks and normalizer.
			if (erwartungmassnahmen != null)
			{
				var erwartung		= new ModificationList(t["Alle Massnahmen"]);

				if(zinssatz != null)
				{
					erwartung.Add(zinssatz);
				}

				if(statischemassnahmen != null)
				{
					erwartung.Add(statischemassnahmen);
				}
				
				if(restkosten != null)
				{
					erwartung.Add(restkosten,0,0);
				}

				erwartung.Add(erwartungmassnahmen);

				if(erwartungrm != null)
				{
					erwartung.Add(erwartungrm);
				}

				if(normalizer != null)
					erwartung.Add(normalizer);

				if(!erwartung.IsEmpty())
				{
					report.AddVersion(erwartung);
				}
			}

			((RenderIstJahresabschluss) ri[0]).SetData(report.GenerateJDoc(new Doc(Document)));
		}
	}

//---------------------------------------------------------------------------

	public class ReportJahresabschlussKonfiguration
	{
		protected List<ModificationList> m_versions;
		
		public ReportJahresabschlussKonfiguration()
		{
			m_versions = new List<ModificationList>();
			// An empty "Originalplanung" list is always version 0 and serves as the comparison
			// baseline. ClearVersions removes it too, so after clearing, the next added version
			// becomes the baseline.
			var l      = new ModificationList(Central.Instance.Translator()["Originalplanung"]);
			m_versions.Add(l);
		}

		public void AddVersion(ModificationList version)
		{
			m_versions.Add(version);
		}

		public void ClearVersions()
		{
			m_versions.Clear();
		}

		public JDoc GenerateJDoc(Doc data)
		{
			// This overload takes the plan accounts from data and does not pin; the overload
			// taking an explicit array always pins.
			return GenerateJDoc(data, data.planungen.ItemArray, false);
		}

		public JDoc GenerateJDoc(Doc data, Jahresabschluss[] planungen)
		{
			return GenerateJDoc(data, planungen, true);
		}
		
		private JDoc GenerateJDoc(Doc data, Jahresabschluss[] planungen, bool pin)
		{
			List<JASequence>                seqs;
			int                             i;
			JTree                           ist;
			JTree                           main;
			JTree                           n;
			int                             j;
			int                             k;
			Allgemeines                     allg;

			seqs = new List<JASequence>();

			// One sequence per version, named after that version's list.
			for (i = 0; i < m_versions.Count; i++)
				seqs.Add(new JASequenceAlternativeManager(m_versions[i].ID.Name, planungen, 0, null).Sequence);
			
			for (i = 0; i < m_versions.Count; i++)
			{
				if (pin)
				{
					for (k = 0; k < seqs[i].Length; k++)
					{
						// Pinning marks every element of the sequence before its modifications are
						// applied.
						seqs[i][k].IsPrevPinned = true;
					}
				}
				
				JASequenceExtension.Apply(m_versions[i], seqs[i]);
			}
			ist = new JTree(data.Jahresabschluesse);
			main = null;

			for (i = 0; i < m_versions.Count; i++)
			{
				n = new JTree(seqs[i].Cast<PropertyProvider>(),m_versions[i].ID.Name,i);
				
				// Version 0 becomes main. Each later version links item j to main's item j, so a
				// later version with more items than main would index past its end.
				if (i == 0)
					main = n;

				for (j = 0; j < n.Items.Length; j++)
				{
					((teldarel.data.Jahresabschluss)n.Items[j].Year).bezeichnungformat = "{0:d}\r\n" + m_versions[i].ID.Name;

					if (i > 0)
						n.Items[j].CompareTo = main.Items[j];
				}

				ist.Childs.Add(n);
			}

			// Groesse and branchenindex come from the document's Allgemeines member and are passed
			// into the generated JJdoc.
			allg = data.doc.Get<Allgemeines>(UP.Allgemeines);

			return new JJdoc(data.currency,ist,allg.groesse,allg.branchenindex);
		}
	}
}
