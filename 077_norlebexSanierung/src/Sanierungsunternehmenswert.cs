/*
 * Values a restructuring case from yearly parameters: discounted free cash flows plus a terminal
 * value, floored by equity plus net bank debt.
 */
using System;
using Evdavik;
using Evdavik.Properties;
using Evdavik.Sim;
// using Evdavik.Sim.Dump;
// using Evdavik.Sim.Solver;
// using SimFoundation;
using teldarel.data;
// using Evdavik.Analyze.Vertical.Mapping;
using norlebex.Sanierung.Kredite;
// using teldarel.unterbewertung;
// using Evdavik.Risiken;

namespace norlebex.Sanierung
{

	public class Sanierungsunternehmenswert
	{
        protected double Wachstumsrate2;

        public Sanierungsunternehmenswert(double Wachstumsrate2)
        {
            this.Wachstumsrate2 = Wachstumsrate2;
        }

		/// <summary>
		/// A zero WACC gives 0. Otherwise, e.g. FCF 10, WACC 0.1, growth 0.02 and default rest 0.03
		/// give 10/0.11 ≈ 90.9, then at least the previous year's floor, divided by the last
		/// discount.
		/// </summary>
		protected double TerminalValue(UWSaniParameter Vorletztes, UWSaniParameter Letztes, double ausfallrest)
		{
            if (Letztes.wacc == 0)
                return 0;
			double pensrv = Math.Max(Vorletztes.eigenkapital + Vorletztes.nettobankverbindlichkeiten, 0);
			return Math.Max(Letztes.freecashflow / (Letztes.wacc - Wachstumsrate2 + ausfallrest), pensrv) / Letztes.diskont;
		}
		#region Simulation

		public static double Unternehmenswert(double Wertgrundlage, double NettobankverbindlichkeitenVorjahr, double EKVorjahr)
		{
			// E.g. base 100, prior net bank debt 40 and prior equity 30 give max(60, 30) = 60.
			return Math.Max(Wertgrundlage - NettobankverbindlichkeitenVorjahr, Math.Max(0, EKVorjahr));
		}

		/// <summary>
		/// Needs at least two years. Year 0 counts undiscounted, the middle years are discounted,
		/// and the last year enters only through the terminal value. A default in year 0 gives 0,
		/// and a later default ends the sum with the previous year's discounted floor.
		/// </summary>
		public double Wertgrundlage(UWSaniParameter[] jahre, double ausfallrest)
		{
			if (jahre[0].Ausfall)
				return 0;

			double sum = jahre[0].freecashflow;
			for (int i = 1; i < jahre.Length - 1; i++)
			{
				if (jahre[i].Ausfall)
                    return sum + (Math.Max(jahre[i-1].eigenkapital + jahre[i-1].nettobankverbindlichkeiten, 0)) / jahre[i-1].diskont;
				sum += jahre[i].freecashflow / jahre[i].diskont;
			}
			return sum + TerminalValue(jahre[jahre.Length - 2], jahre[jahre.Length - 1], ausfallrest);
		}
		#endregion
	}
}
