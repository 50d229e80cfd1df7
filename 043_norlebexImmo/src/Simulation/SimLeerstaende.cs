/*
 * Holds vacancy-duration distributions, each keyed by the month it starts from, and draws a
 * duration for a given month.
 */
using System;
using System.Linq;
using Evdavik.Destiny;

namespace norlebex.Immo.Simulation
{
	public class SimLeerstand
	{
		public readonly int frommonth;
		public readonly IDistribution leerstand;
		public SimLeerstand(int frommonth, IDistribution leerstand) { this.frommonth=frommonth; this.leerstand=leerstand; }
	}

	public class SimLeerstaende
	{
		public readonly SimLeerstand[] leerstaende;

		public SimLeerstaende(SimLeerstand[] leerstaende)
		{
			if (leerstaende == null || leerstaende.Length == 0) throw new ArgumentNullException();

			// A zero-vacancy entry from month 0 is put in front so that every month from zero
			// finds an entry.
			if(leerstaende[0].frommonth>0)
				this.leerstaende = new []{new SimLeerstand(0, Constant.Zero)}.Union(leerstaende).ToArray();
			else
				this.leerstaende=leerstaende;
		}

		public int Draw(int month)
		{
			if (leerstaende.Length == 0) return 0;

			// Takes the last entry starting at or before the month, which expects ascending order;
			// the draw is cast to int.
			return(int) leerstaende.Last(x => x.frommonth <= month).leerstand.DrawLocked();
		}
	}
}
