/*
 * Holds the per-mix figures that the WACC, coefficient-of-variation, SAQ and risk-profile reports
 * draw from, and the table renderer for parameter reports. The Formulas constructor reads
 * parameters from the document once. It looks up simulation results for the mix and derives the
 * cumulative PD and the adjusted PD (ptv), turning missing simulation data into NaN. Each subclass
 * then creates its valuation model, which Modell exposes for the discounting methods.
 * RenderParameter takes its document and mix through SetData and builds a fresh table on each
 * RenderTable call. RenderOutcomeParameter turns one OutcomeReportDefinition into one row per
 * line.
 */
using Evdavik.TimeSeries; // XmlDocFlowParser
using System;
using System.Drawing;

using teldarel.data;
using Evdavik.Sim;
// using Evdavik.Reports;
// using teldarel.Fgwp;
using Evdavik.Formatting;
using Evdavik.Aggr;
using Evdavik.Basics;
using Evdavik.DropZone;
using Evdavik.Elements.Table;
using Evdavik.Render;
// using Evdavik.Rendering;
// using Evdavik.Sim.Filter;

namespace norlebex.UWert.Reports
{
	public abstract class Formulas
	{
        public readonly Risikomass rm;
        public readonly double Result;
        public readonly double conditionalergebnis;
        public readonly Evdavik.Sim.Result ergebnis0;
        public readonly double niveau;
		public readonly double Marktrendite;
		public readonly double DevMR;
		public readonly double rlz;
        public readonly int Frsp;
        public readonly double d;
		public readonly double ptv;
        public readonly string ptvlabel;
		public readonly double PDkum;
        public readonly string PDkumlabel;
        public readonly double w2;
        protected readonly UWDocument m_doc;
        public readonly int tvperiod;
        public readonly ACParam ac;
        public abstract double Diskontierungssatz();
        public abstract UW_FK Modell { get; }

		public Formulas(UWDocument doc, int mix)
		{
            rm = Risikomass.CreateRisikomass(doc.UWParameter.Risikomass);
			niveau = doc.UWParameter.Niveau;
			DevMR = doc.UWParameter.DevMR;
			Marktrendite = doc.UWParameter.RenditeMarktportfolio;
            rlz = doc.UWParameter.rlz;            
            w2 = doc.Wachstum.WachstumsrateUmsatz2;
            m_doc = doc;
            tvperiod = doc.TVPeriod;
            Frsp = doc.UWParameter.FirstRiskPeriod;
            // The mean and conditional result are taken at the representative period derived from
            // tvperiod, while ergebnis0 below is read at the first risk period.
            int realtvperiod = m_doc.UWParameter.RealRepresentativePeriod(tvperiod);
            ac = doc.ACParam;
            // mix is set before any lookup, because the result, likeliness and BedPD calls below
            // all index by it.
            this.mix = mix;
            // Without a simulation (doc.Sim null) or a result the values are NaN, not an exception.
            Evdavik.Sim.Result result = m_doc.Sim?.Result[doc.UWParameter.ergebnisbezug, realtvperiod, this.mix];
            if (result == null)
            {
                Result = double.NaN;
                conditionalergebnis = double.NaN;
            }
            else
            {
                Result = result.mw;
                conditionalergebnis = result.conditionalmw ?? double.NaN;
            }
            ergebnis0 = m_doc.Sim?.Result[doc.UWParameter.ergebnisbezug, Frsp, this.mix];
            // An empty abort condition means a cumulative PD of 0, and PDkumlabel is then left
            // unset.
            if (ac.IsAbortEmpty)
            {
                PDkum = 0.0;
            }
            else
            {
                Evdavik.Sim.Likeliness l = doc.Sim?.Likeliness[ac.AbortCondition, tvperiod, mix];
                PDkum = l == null ? double.NaN : l.Probability;
                IResultPositionLabel label = Evdavik.Aggr.DefaultResultLabel.PositionResultLabel(doc.doc);
                PDkumlabel = label.PositionLabel(ac.AbortCondition, FormatGrading.A33_Prozent);
            }

            // tvperiod and mix are already assigned at this point, which BedPD needs for its
            // lookups.
            ptv = BedPD(doc, out ptvlabel);
			d = 1.0 - doc.UWParameter.Diversifikationsfaktor;
		}

        public int mix { get; private set; }

        /// <summary>
        /// Picks the PD used for the terminal value according to the PDAnpassen setting, and
        /// returns its display label through the out parameter. The label stays empty for the
        /// default case and for an empty abort condition.
        /// </summary>
        protected double BedPD(UWDocument doc, out string label)
        {
            label = string.Empty;
            IResultPositionLabel lfactory = Evdavik.Aggr.DefaultResultLabel.PositionResultLabel(doc.doc);

            PDAnpassen pda = doc.UWParameter.PDAnpassen;
            switch (pda)
            {
                case PDAnpassen.Clausula:
                    ACParam ac = doc.ACParam;
                    if (ac.IsAbortEmpty)
                    {
                        return 0.0;
                    }
                    label = lfactory.PositionLabel(ac.AbortCondition, FormatGrading.A33_Prozent);
                    // The likeliness is read under the abort condition name with "2" appended,
                    // while the constructor's PDkum uses the plain name.
                    return doc.Sim.Likeliness[ac.AbortCondition+"2", tvperiod, mix].Probability;
                case PDAnpassen.Finanzrating:
                    label = lfactory.PositionLabel("FinanzratingPD", FormatGrading.A33_Prozent);
                    return doc.Sim?.Result["FinanzratingPD", tvperiod, mix]?.mw ?? double.NaN;
                case PDAnpassen.FinanzratingMittelwert:
                    label = "Finanzrating Mittelwerte";
                    // The mean financial rating over the simulation is converted to a probability
                    // with R15_To_P.
                    return RatingPod.R15_To_P((float)teldarel.MJPlanung.FinanzratingFunction.MWFinanzrating(doc.Sim, tvperiod, mix)); 
                default: return 0.0;
            }
        }

        /// <summary>
        /// A null simulation or a missing result gives NaN. The same pattern is used by the next
        /// two lookups.
        /// </summary>
        public double MeanResult(string item, int year)
        {
            return m_doc.Sim?.Result[item, year, mix]?.mw ?? double.NaN;
        }

        public double ErgebnisConditional(string item, int year)
        {
            return m_doc.Sim?.Result[item, year, mix]?.conditionalmw ?? double.NaN;
        }

        public double RisikomengeSplitted()
        {
            return m_doc.Sim?.Result["RMSplitted", 0, mix]?.conditionalmw ?? double.NaN;
        }

        public double Risikopreis()
		{
			// The market excess return is divided by the value rm.Normal gives for the
			// complementary level. For example, Marktrendite 0.08 and rlz 0.03 give a numerator of
			// 0.05.
			return (Marktrendite - rlz) / rm.Normal(1.0 - niveau, Marktrendite, DevMR);
		}

		public double Diskontierungszins()
		{
			// Modell must be a UWDCF. The rate is the reciprocal of the terminal value multiple,
			// so a multiple of 12.5 gives 8%.
			return 1.0 / ((UWDCF)Modell).TerminalValueMultiple();
		}

		/// <summary>
		/// Per-year rate from the cumulative PD, e.g. PDkum 0.19 over 2 periods gives 10%.
		/// </summary>
		public double AverageDefault()
		{
			return 1.0 - Math.Pow(1.0 - PDkum, 1.0 / tvperiod);
		}

		/// <summary>
		/// Macauly_Finanzrating
		/// </summary>
		public double MacaulyDuration()
		{
			// The ratio is the sum of (i+1) * E_i / (1+rlz)^(i+1) over tvperiod years, divided by
			// the Risikoprofil mean at period -1. With rlz 0.05, E_0 100 and E_1 110, the sum is
			// 95.24 + 199.55 = 294.79. Any NaN mean makes the result NaN.
			double e = MeanResult("Risikoprofil", -1);
			double n = 0.0;
			double g = this.rlz + 1.0;
			double gg = g;
			for (int i = 0; i < tvperiod; i++)
			{
				n += (i + 1) * MeanResult(m_doc.UWParameter.ergebnisbezug, i) / gg;
				gg = gg * g;
			}
			return n / e;
		}
	}

    /// <summary>
	/// Entspricht UWVariationskoeffizient.
	/// </summary>
    public class FormulasVariationskoeffizient : FormulasRisikozuschlag
    {
        public readonly UWVariationskoeffizient um;
        public override UW_FK Modell { get { return um; } }
        /// <summary>
        /// The model is created only after the base constructor has finished, so Modell is still
        /// null while Formulas' constructor runs. Code in that constructor must not use it.
        /// </summary>
        public FormulasVariationskoeffizient(UWDocument doc, int mix)
            :base(doc, mix)
        {            
            um = new UWVariationskoeffizient(doc, MassnahmeSimulation.Create(doc, mix));
        }
    }

    /// <summary>
	/// Entspricht UWRisikozuschlag.
	/// </summary>
    public class FormulasWACC : FormulasRisikozuschlag
    {
        public readonly UWRisikozuschlag um;
        public override UW_FK Modell { get { return um; } }
        public FormulasWACC(UWDocument doc, int mix)
            :base(doc, mix)
        {
            um = UWRisikozuschlag.Create(doc, MassnahmeSimulation.Create(doc, mix));
        }

        public Risikomengen Risikomenge { get { return uf.EKB; } }
    }
    
	/// <summary>
	/// Entspricht UWStructuredEquityCurve.
	/// </summary>
	public class FormulasSAQ : FormulasDCF
	{
		protected internal readonly UWSEQ um;
		public override UW_FK Modell { get { return um; } }
		public FormulasSAQ(UWDocument doc, int mix)
			:base(doc, mix)
		{
			um = new UWSEQ(doc, MassnahmeSimulation.Create(doc, mix));
		}

        public Risikomengen Risikomenge { get { return um.EKB; } }

        /// <summary>
        /// This model has no single discount rate, so NaN is returned, and report lines that print
        /// it show NaN.
        /// </summary>
        public override double Diskontierungssatz()
        {
            return double.NaN;
        }
	}

	public class FormulasRisikoprofil : Formulas
	{
		private readonly UWRisikoprofil um;
		public override UW_FK Modell { get { return um; } }
		public FormulasRisikoprofil(UWDocument doc, int mix)
			:base(doc, mix)
		{
			um = new UWRisikoprofil(doc, mix);
		}

        public override double Diskontierungssatz()
        {
            return double.NaN;
        }
	}


    /// <summary>
	/// Rendert die ParameterTabelle.
	/// </summary>
	public abstract class RenderParameter : TableRenderInfo, IRenderUW, IAlternativeChild
    {
        protected UWDocument m_doc;
        protected int m_mix;
        /// <summary>
        /// Called by RenderTable after the table and f exist. Implementations add rows to table.
        /// </summary>
        public abstract void CreateContent();
        
        protected FormulasVariationskoeffizient f;

        XmlDocFlowParser m_parser = new XmlDocFlowParser();

        public bool InnerFrame = true;

        public RenderParameter()
        {
        }

        /// <summary>
        /// SetData must be called before RenderTable, which reads m_doc without a null check.
        /// </summary>
        public void SetData(UWDocument doc, int mix)
        {
            m_doc = doc;
            m_mix = mix;
        }

        protected string DateRange(DateTime begin, DateTime ende)
        {
            if (begin == ende)
            {
                return begin.ToString("yyyy");
            }
            else
            {
                return string.Format("{0:yyyy}-{1:yyyy}", begin, ende);
            }
        }

        protected XmlDocFlowParser parser
        {
            get { return m_parser; }
        }

        /// <summary>
        /// Setting the alternative changes the mix used by the next RenderTable call.
        /// </summary>
        int IAlternativeChild.Alternative
        {
            get
            {
                return m_mix;
            }
            set
            {
                m_mix = value;
            }
        }

        public override void RenderTable(RenderLayoutArgs r)
        {
            // A new TableDef is created on each render. Without a simulation an empty table is
            // kept and nothing is drawn.
            table = new TableDef();
            if (m_doc.Sim == null)
            {
                return;
            }
            // f is rebuilt for the current document and mix on every render, before CreateContent
            // can use it.
            f = new FormulasVariationskoeffizient(m_doc, m_mix);
            CreateContent();

            // The fixed widths assume that CreateContent produced at least three columns.
            table.Columns[0].fixedwidth = 200;
            table.Columns[1].fixedwidth = 50;
            table.Columns[2].fixedwidth = 100;
            table.KeepAllTogether();
            // InnerFrame chooses the standard table frame; otherwise only a blue outer box is
            // drawn.
            if (InnerFrame)
            {
                TableStyles.DefaultTableFrame(table);
            }
            else
            {
                table.BoxFrame = Pens.Blue;
            }
            table.Render(r.g);
        }
    }

    public class RenderOutcomeParameter : RenderParameter
    {
        OutcomeReportDefinition m_report;
        public RenderOutcomeParameter(OutcomeReportDefinition def)
            :base()
        {
            m_report = def;
        }

        public override void CreateContent()
        {
            // Each report line fills its own row, formatted with the shared parser and the
            // document currency. Every row is at least 20 high.
            foreach (IOutcomeLine line in m_report.lines)
            {
                TableRow r = table.AddRow();
                line.FillRow(r, parser, m_doc.Currency);
                r.minheight = 20;
            }
        }
    }
}
