/*
 * A report paragraph that renders key figures for a set of year-end closings, using a report
 * definition from the JA configuration. The constructor checks that the definition exists and adds
 * a RenderJahresabschluesse child. SetData later picks the years according to the Jahresauswahl
 * flags. It hands them, together with currency, size and industry index from the document, to that
 * child.
 */
using System;
using System.Collections.Generic;
using Evdavik.Properties;
using Evdavik.Render;
using Evdavik.Aggr;
using teldarel.MJPlanung;
using teldarel.data;
using JAConfig = teldarel.MJPlanung.JAConfig;

namespace norlebex.uprofil
{
	public class KennzahlenReport : Paragraph
	{
		protected RDoc m_doc;
		protected string m_ReportDefinition;
		protected Jahresauswahl m_auswahl;
		protected bool m_MitMasnahmen;

		public KennzahlenReport(string definition)
			: this(definition, true, false, Jahresauswahl.Ist)
		{
			m_MitMasnahmen = false; // hardcoded cancel massnahmen in kennzahlenberechnung
		}

		public KennzahlenReport(string definition, bool WithBenchmarkAndDelta, bool MitMassnahmen, Jahresauswahl auswahl)
		{
			m_ReportDefinition = definition;
			m_auswahl = auswahl;

			if (m_auswahl == Jahresauswahl.None)
				throw new InvalidOperationException("keine Jahresauswahl in appdef vorgenommen");

			m_MitMasnahmen = MitMassnahmen;

			JAConfig jc = Evdavik.Services._AggrServicesExtension.JAConfig(Evdavik.Services._CentralServices.Catalog(Evdavik.Central.Instance));
			if (!jc.Reports.ContainsKey(definition))
				throw new InvalidOperationException(string.Format("Report Definition {0} existiert nicht", definition));

			Add(new RenderJahresabschluesse(jc.Reports[definition].lines) { WithBenchmark = WithBenchmarkAndDelta, WithDelta = WithBenchmarkAndDelta });
		}

		public override void SetData(Paragraph ri)
		{
			// The RDoc is rebuilt on every call, so it reflects the current Document.
			m_doc = new RDoc(Document);

			Allgemeines all = m_doc.doc.Get(UP.Allgemeines);

			List<Evdavik.Properties.PropertyProvider> pp = new List<Evdavik.Properties.PropertyProvider>();
			// Compare mode collects closings and plans whose Stichtag date equals either compare
			// year, and a record matching both years is added twice. With one match, the last plan
			// is added as a second column. With no match, the last closing and the first plan are
			// used. With more than two matches, all are kept.
			if (m_auswahl.HasFlag(Jahresauswahl.Compare))
			{
				PlanParameter planP = m_doc.planparameter;
				DateTime y1 = planP.CompareYear1;
				DateTime y2 = planP.CompareYear2;

				foreach (Jahresabschluss j in m_doc.Jahresabschluesse)
				{
					if (y1.Date == j.Stichtag.Date) pp.Add(j);
					if (y2.Date == j.Stichtag.Date) pp.Add(j);
				}

				foreach (Jahresabschluss j in m_doc.planungen)
				{
					if (y1.Date == j.Stichtag.Date) pp.Add(j);
					if (y2.Date == j.Stichtag.Date) pp.Add(j);
				}

				if (pp.Count == 1) pp.Add(m_doc.planungen.letzter());
				else if (pp.Count == 0)
				{
					pp.Add(m_doc.Jahresabschluesse.letzter());
					pp.Add(m_doc.planungen[0]);
				}
			}
			else
			{
				if (m_auswahl.HasFlag(Jahresauswahl.Ist))
					pp.AddRange(m_doc.Jahresabschluesse.ItemArray);

				if (m_auswahl.HasFlag(Jahresauswahl.Plan))
				{
					if (!m_MitMasnahmen)
						pp.AddRange(m_doc.planungen.ItemArray);
					else
					{
						// With measures on, the plans are wrapped in a sequence, and the measures
						// are applied to it before the plans are added.
						JASequence seqPlan = new JASequenceAlternativeManager("Kennzahlen", m_doc.planungen.ItemArray, 0, null).Sequence;
						RangeCompare.MitMassnahmen(Document).Apply(seqPlan);
						pp.AddRange(seqPlan);
					}
				}
			}

			JJdoc jj = new JJdoc(m_doc.currency, new JTree(pp, null, -1), all.groesse, all.branchenindex);

			((RenderJahresabschluesse)ri[0]).SetData(jj);
		}
	}
}
