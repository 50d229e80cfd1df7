/*
 * Holds one year's and one alternative's valuation inputs for the WACC calculation in a
 * UWSaniParameter. The constructor seeds those inputs from the mean values of the findings. It
 * also binds ten drop-zone result items to setter delegates and hands these bindings to the
 * caller's buffer, so later updates can overwrite the seeded values. UpdateWACC computes the rate
 * from the current inputs and chains the discount factor onto the previous year's parameters.
 */
using norlebex.UWert;
using Evdavik.BaseData;
using Evdavik.Documents;
using Evdavik.Infrastructure;
using Evdavik.DropZone;
using Evdavik.Sim;
using System;
using System.Collections.Generic;

namespace norlebex.Sanierung.Kredite
{
	using Summary = Evdavik.DropZone.Summary; // a global namespace Summary (040) hides the type
    public struct WACCIndex
    {
        private UWSaniParameter m_param;
        private Evdavik.DropZone.DropZone dropZone;

        private WACC m_wacc;

        private List<ResultValue> m_buffered;
        private List<ResultValue> m_const;

        private Evdavik.DropZone.BearVector m_bear;

        public WACCIndex(Evdavik.DropZone.DropZone q, WACC wacc, Findings erg, int year, int alt,
                         Evdavik.DropZone.BearVector bv, List<ResultValue> buffer)
        {
            // Assigning default first gives every field a value, which a struct constructor needs
            // before it can call instance methods such as Ini or create delegates from them.
            this = default(WACCIndex);
            if (q == null)
            { throw new ArgumentNullException(); }
            this.dropZone = q;
            m_buffered = new List<ResultValue>();
            m_const = new List<ResultValue>();
            #region Results

            // Delegates made from this struct's methods each capture a boxed copy of the struct as
            // it stands when created, so the setters act on that copy's m_param; it is assigned
            // here, before any delegate is made.
            m_param = new UWSaniParameter(year, alt);

            Ini(bv, "pensionsrueckstellungen",
                new CopyValue<double>(this.PR),
                year, alt);

            Ini(bv, "verzinslicheVerbindlichkeiten",
                new CopyValue<double>(this.VBZ),
                year, alt);

            Ini(bv, "eigenkapital",
                new CopyValue<double>(this.EK),
                year, alt);

            Ini(bv, "fremdkapital",
                new CopyValue<double>(this.FK),
                year, alt);

            Ini(bv, "ebit",
                new CopyValue<double>(this.EBIT),
                year, alt);


            Ini(bv, "eigenkapitalquote",
                new CopyValue<double>(this.EKQ),
                year, alt);


            Ini(bv, "nettobankverbindlichkeiten",
                new CopyValue<double>(this.NBV),
                year, alt);

            Ini(bv, "freecashflow",
                new CopyValue<double>(this.FCF),
                year, alt);

            Ini(bv, "Jahresueberschuss",
                new CopyValue<double>(this.JU),
                year, alt);

            Ini(bv, "zinsaufwendungen",
                new CopyValue<double>(this.ZA),
                year, alt);

            #endregion
            // WACC Tools
            m_wacc = wacc;

            m_param.m_pensionsrueckstellungen =
                ((Summary) erg.Result["pensionsrueckstellungen", year, alt]).mw;

            m_param.m_verzinslicheVB =
              ((Summary)erg.Result["verzinslicheverbindlichkeiten", year, alt]).mw;

            m_param.m_eigenkapital =
               ((Summary)erg.Result["eigenkapital", year, alt]).mw;

            m_param.m_fremdkapital =
              ((Summary)erg.Result["fremdkapital", year, alt]).mw;

            m_param.m_ebit =
           ((Summary)erg.Result["ebit", year, alt]).mw;

            // The CE value is only seeded here; no drop-zone binding updates it.
            m_param.m_CE =
                ((Summary)erg.Result["betriebsnotwendigesvermoegenCE", year, alt]).mw;

            m_param.m_eigenkapitalquote =
                ((Summary)erg.Result["eigenkapitalquote", year, alt]).mw;

            m_param.m_nettobankverbindlichkeiten =
               ((Summary)erg.Result["nettobankverbindlichkeiten", year, alt]).mw;

            m_param.freecashflow =
             ((Summary)erg.Result["freecashflow", year, alt]).mw;

            m_param.Jahresueberschuss =
             ((Summary)erg.Result["Jahresueberschuss", year, alt]).mw;

            m_param.m_zinsaufwand =
             ((Summary)erg.Result["zinsaufwendungen", year, alt]).mw;

            // The bindings reach the caller only here, after all ten have been made.
            buffer.AddRange(this.m_buffered);
        }

        public UWSaniParameter param
        {
            get
            {
                return this.m_param;
            }
        }

        // UpdateMethods, compliant Delegates ( Friend )

        void FCF(double source)
        {
            m_param.freecashflow = source;
        }

        void PR(double source)
        {
            m_param.m_pensionsrueckstellungen = source;
        }
        void VBZ(double source)
        {
            m_param.m_verzinslicheVB = source;
        }

        void EK(double source)
        {
            m_param.m_eigenkapital = source;
        }

        void FK(double source)
        {
            m_param.m_fremdkapital = source;
        }

        void EBIT(double source)
        {
            m_param.m_ebit = source;
        }

        void EKQ(double source)
        {
            m_param.m_eigenkapitalquote = source;
        }

        void NBV(double source)
        {
            m_param.m_nettobankverbindlichkeiten = source;
        }

        void JU(double source)
        {
            m_param.Jahresueberschuss = source;
        }

        void ZA(double source)
        {
            m_param.m_zinsaufwand = source;
        }

        public void Ausfall(bool source)
        {
            m_param.Ausfall = source;
        }

        // Update Methods end
        public void UpdateWACC(UWSaniParameter vorjahr)
        {
            // Without a previous year the discount factor starts at 1, so it compounds across
            // years: a first year with wacc 0.08 gives 1.08, and a next year with 0.05 gives 1.08
            // × 1.05 = 1.134.
            double diskontvorwert = vorjahr?.diskont ?? 1;

            // The rate is derived from m_param as it stands now, so inputs written through the
            // setters after this call do not change it.
            m_param.wacc = m_wacc.wacc(m_param);
            m_param.diskont = diskontvorwert * (1 + param.wacc);
        }

        void Ini(Evdavik.DropZone.BearVector bv, string item, CopyValue<double> copy,
                 int year, int alternative)
        {
            // Adds the drop-zone entry for item, year and alternative to the bear vector and pairs
            // the returned handle with the setter in a buffered ResultValue.
            m_buffered.Add(new ResultValue<double>(
                            bv.Add(this.dropZone[new Evdavik.Sim.ResultName(item, year, alternative)]),
                            copy));
        }

        public void UpdateConst()
        {
            foreach (var v in m_const)
            {
                v.Update();
            }
        }
    }

    public delegate void CopyValue<T>(T source);
}
