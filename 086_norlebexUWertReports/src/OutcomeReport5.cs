/*
 * Lays out the yearly value calculation table shared by the WACC5 report. The constructor fixes
 * the number of year columns, and the Fill methods each append rows of OutcomeVector. Every row
 * array has years + 1 slots, and the extra last slot holds a total or stays empty. Derived reports
 * call FillHeader, then FillWkt, then their own rows, then FillUW. FillUW discounts each year's
 * after-tax payment, folds the last column into a terminal value, and sums subtotals per planning
 * phase. FillUWStichtag repeats that discounting, rescaled to the valuation date.
 */
using System;

using teldarel.data;
using Evdavik.Sim;
// using Evdavik.Reports;
// using teldarel.Fgwp;
using Evdavik.Formatting;
using Evdavik.Aggr;
using Evdavik.Basics;
using Evdavik.DropZone;
using Evdavik.Render;
// using Evdavik.Rendering;
// using Evdavik.Sim.Filter;

using System.Linq;

namespace norlebex.UWert.Reports
{
    public class OutcomeReport5 : OutcomeReportDefinition
    {
        protected readonly int tvperiod;
        protected readonly int years;
        protected readonly UWDocument doc;
        protected readonly Formulas f;

        public OutcomeReport5(UWDocument doc, Formulas f)
        {
            tvperiod = doc.TVPeriod;
            // The column count covers the plan periods, the phase-1 growth years and one terminal
            // year, capped by the simulation's period count. For example, 3 plans, LaengePhase1 2
            // and MaxPeriods 10 give 6.
            years = Math.Min(doc.Sim.MaxPeriods, doc.Planungen.Length + doc.Wachstum.LaengePhase1 + 1);
            this.doc = doc;
            this.f = f;
        }

        public void FillHeader()
        {
            // The colspan of years + 3 spans the year columns, the total slot and the label
            // column(s).
            Add(new HeaderLine("Berechnung des Unternehmenswertes") { colspan = years + 3 });
            DateTime start = doc.Planungen[0].enddate;
            // The slot at index years stays null, so the header has an empty cell above the total
            // column.
            string[] values = new string[years + 1];
            for (int i = 0; i < years; i++)
            {
                values[i] = start.AddYears(i).ToString("yyyy");
            }
            Add(new OutcomeVector(string.Empty, values));
        }

        public void FillWkt()
        {
            // Without a simulation no probability rows are added, and the table simply lacks these
            // three lines.
            if (doc.Sim != null)
            {
                object[] values = new object[years + 1];
                for (int i = 0; i < years; i++)
                {
                    // Each lookup uses the key with a "2" suffix for year i and this formula's
                    // mix. A missing entry leaves a null cell instead of failing.
                    Evdavik.Sim.Likeliness l = doc.Sim.Likeliness["Illiquiditaet2", i, f.mix];
                    values[i] = l == null ? null : (object)l.Probability;
                }
                Add(new OutcomeVector("BedingteIlliquiditaet", values));

                values = new object[years + 1];
                for (int i = 0; i < years; i++)
                {
                    Evdavik.Sim.Likeliness l = doc.Sim.Likeliness["Ueberschuldung2", i, f.mix];
                    values[i] = l == null ? null : (object)l.Probability;
                }
                Add(new OutcomeVector("BedingteÜberschuldung", values));

                values = new object[years + 1];
                for (int i = 0; i < years; i++)
                {
                    Evdavik.Sim.Likeliness l = doc.Sim.Likeliness["Insolvenz2", i, f.mix];
                    values[i] = l == null ? null : (object)l.Probability;
                }
                Add(new OutcomeVector("BedingteInsolvenz", values));
            }
        }

        public void FillUW()
        {
            object[] values = new object[years + 1];
            Ergebnisbezug ergebnis = ((UWDCF)f.Modell).Ergebnisbezug;
            for (int i = 0; i < years; i++)
            {
                values[i] = ergebnis.Zahlung(i);
            }
            Add(new OutcomeVector("MittelwertErgebnisbezug", values, doc.UWParameter.ergebnisbezug));

            values = new object[years + 1];
            for (int i = 0; i < years; i++)
            {
                values[i] = ergebnis.ZahlungNachSteuer(i);
            }
            Add(new OutcomeVector("MittelwertZahlung", values, doc.UWParameter.ergebnisbezug));

            object[] disk = new object[years + 1];
            object[] disper = new object[years + 1];
            object[] terminalValues = new object[years + 1];

            double unternehmenswert = 0;
            double individualValue = 0;
            // The discount object is stateful. StepTo(i) is called in ascending year order before
            // CurrentDiskontFaktor reads the factor for that year.
            IDiskont discountRate = ((UWDCF)f.Modell).Diskontsatz();
            for (int i = 0; i < years; i++)
            {
                discountRate.StepTo(i);
                disk[i] = discountRate.CurrentDiskontFaktor(((UWDCF)f.Modell).Zahlung(i));
                // In the last column the discount factor is replaced so that dividing the payment
                // by it capitalises the terminal value. With years == 1 the factor is 1/TVM.
                // Otherwise it is disk[i-1]/TVM. For example, a previous factor of 1.2, TVM 12.5
                // and a payment of 100 give 100 * 12.5 / 1.2 ≈ 1041.7.
                if (years == 1)
                {
                    disk[i] = 1.0 / ((UWDCF)f.Modell).TerminalValueMultiple();
                }
                else if (i == years - 1)
                {
                    disk[i] = (double)disk[i - 1] / ((UWDCF)f.Modell).TerminalValueMultiple();
                }

                // The discount factors are divisors, not multipliers. Each discounted period value
                // is the payment divided by its factor.
                disper[i] = ergebnis.ZahlungNachSteuer(i) / ((double)disk[i]);
                unternehmenswert += (double)disper[i];
                // The running sum is closed at the end of the plan periods, at the end of phase 1
                // and at the last column. With 3 plans, phase 1 of 2 and 6 years, subtotals land
                // at indices 2, 4 and 5. When years is capped below these indices, the later
                // breaks never occur.
                if (i == doc.Planungen.Length - 1 || i == doc.Planungen.Length + doc.Wachstum.LaengePhase1 - 1 || i == years - 1)
                {
                    terminalValues[i] = unternehmenswert;
                    individualValue += unternehmenswert;
                    unternehmenswert = 0;
                }
            }
            // The extra last slot holds the grand total of all phase subtotals.
            terminalValues[years] = individualValue;

            Add(new OutcomeVector("Diskontierungsfaktor", disk));
            Add(new OutcomeVector("diskontierterPeriodenwert", disper));
            Add(new OutcomeVector("Unternehmenswert", terminalValues));
        }

        public void FillUWStichtag()
        {
            object[] values = new object[years + 1];
            Ergebnisbezug ergebnis = ((UWDCF)f.Modell).Ergebnisbezug;
            for (int i = 0; i < years; i++)
            {
                values[i] = ergebnis.Zahlung(i);
            }

            values = new object[years + 1];
            for (int i = 0; i < years; i++)
            {
                values[i] = ergebnis.ZahlungNachSteuer(i);
            }

            object[] disk = new object[years + 1];
            object[] disper = new object[years + 1];
            object[] terminalValues = new object[years + 1];

            double unternehmenswert = 0;
            double individualValue = 0;
            IDiskont discountRate = ((UWDCF)f.Modell).Diskontsatz();
            double lastdisk = discountRate.EinzelDiskontFaktor(((UWDCF)f.Modell).Zahlung(years), years);
            // Valuation-date adjustment: the single-period rate for the terminal year is
            // compounded over the days between the first plan's start and the valuation date,
            // using a 360-day year. For example, a rate of 0.08 and 180 days give 1.08^0.5 ≈
            // 1.039. A valuation date before the start makes the exponent negative and the scale
            // below 1.
            double nenner = Math.Pow(1 + lastdisk, (doc.UWParameter.stichtag - doc.Planungen[0].startdate).TotalDays / 360.0);
            for (int i = 0; i < years; i++)
            {
                discountRate.StepTo(i);
                disk[i] = discountRate.CurrentDiskontFaktor(((UWDCF)f.Modell).Zahlung(i));
                if (years == 1)
                {
                    disk[i] = 1.0 / ((UWDCF)f.Modell).TerminalValueMultiple();
                }
                else if (i == years - 1)
                {
                    disk[i] = (double)disk[i - 1] / ((UWDCF)f.Modell).TerminalValueMultiple();
                }
                // This is the same discounting as in FillUW, with every period value scaled by the
                // same valuation-date factor. Subtotals and the total therefore scale by it as
                // well.
                disper[i] = ergebnis.ZahlungNachSteuer(i) / ((double)disk[i]) * nenner;
                unternehmenswert += (double)disper[i];
                if (i == doc.Planungen.Length - 1 || i == doc.Planungen.Length + doc.Wachstum.LaengePhase1 - 1 || i == years - 1)
                {
                    terminalValues[i] = unternehmenswert;
                    individualValue += unternehmenswert;
                    unternehmenswert = 0;
                }
            }
            terminalValues[years] = individualValue;

            Add(new OutcomeVector("diskontierterPeriodenwertStichtag", disper));
            Add(new OutcomeVector("UnternehmenswertStichtag", terminalValues));
        }
    }
}
