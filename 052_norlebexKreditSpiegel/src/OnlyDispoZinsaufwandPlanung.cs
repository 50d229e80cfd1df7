/*
 * Estimates the year's interest on bank liabilities from overdraft credit lines alone. The
 * constructor turns every overdraft credit already running at the planning year's start into a
 * Dispo. Each Dispo holds the expected normal and overdraft rates for the year and its limit in
 * euro. The constructor then sorts them. Compute reads the bank liabilities from the planning year
 * and prices them against those limits in that order.
 */
using System;
using System.Collections.Generic;
using norlebex;
using norlebex.Divers;
using teldarel.data;
using System.Runtime.CompilerServices;
using norlebex.uprofil;
using norlebex.Risikofaktor;
using Evdavik.Services;
using Evdavik.Properties;
using Evdavik.TimeSeries;


namespace norlebex.KreditSpiegel
	{
	#region OnlyDispoZinsaufwandPlanung
	public class OnlyDispoZinsaufwandPlanung
	{
		protected readonly IPropertyAccessor<double> i_vBanken;
		protected readonly PropertyProvider m_planjahr;
		protected readonly Dispo[] m_Dispo;

		public OnlyDispoZinsaufwandPlanung(Jahresabschluss planjahr, Kreditinventar ks, Faktoreninventar rfi, int year)
			{
			List<Dispo> dispos = new List<Dispo>();
			foreach (BaseKredit kr in ks.DispoKredite.kredite)
				{
				// Credits starting after the planning year's start are left out. The first phase
				// is cast to PhaseDispo, so it must be one.
				if (kr.anfang <= planjahr.startdate)
					{
					PhaseDispo dipso = (PhaseDispo)kr.Phasen[0];
					dispos.Add(new Dispo(dipso.Zinssatz, kr.nominal, dipso.uezins, kr.waehrung, rfi, year));
					}
				}
			if (dispos.Count == 0)
				throw new InvalidOperationException("kein Kontokorrentkredit angelegt, oder Kontokorrent beginnt später als Planungsphase");
			// Sorting by ascending normal rate makes Compute fill the cheapest limits first.
			dispos.Sort();
			m_Dispo = dispos.ToArray();

			m_planjahr = planjahr;
			i_vBanken = planjahr.Template.SafeAccessorOf<double>("verbindlichkeitenBanken0");
			}
		public double Compute()
			{
			double Vbanken = m_planjahr[i_vBanken];
			// Zero or negative liabilities cost no interest.
			if (Vbanken <= 0)
				return 0;

			double zins = 0;
			for (int a = 0; a < m_Dispo.Length; ++a)
				{
				// Example: liabilities of 150 against limits of 50 at 5% and 80 at 6% add 2.5 and
				// 4.8, leaving 20.
				double hilf = Math.Min(Vbanken, m_Dispo[a].LimitEUR);
				zins += m_Dispo[a].NormZinsaufwand(hilf);
				Vbanken -= hilf;
				if (Vbanken <= 0)
					return zins;
				}
			// Whatever exceeds all limits is split equally over every line at its overdraft rate,
			// so the 20 left above becomes 10 per line.
			double frag = Vbanken / m_Dispo.Length;
			for (int a = 0; a < m_Dispo.Length; ++a)
				{
				zins += m_Dispo[a].UeZinsaufwand(frag);
				}

			return zins;
			}

		protected class Dispo : IComparable
			{
			public Dispo(ZinsDefinition zins, double limit, ZinsDefinition uezins, string currency, Faktoreninventar fi, int year)
				{
				m_Zinssatz = zins.Erwartungswert(fi, year);
				m_LimitEUR = fi.ConvertToEUR(limit, year, currency);
				m_UeZinssatz = uezins.Erwartungswert(fi, year);
				}
			public int CompareTo(object @ref)
				{
				var r = @ref as Dispo;
				return Math.Sign(m_Zinssatz - r.m_Zinssatz);
				}
			public double LimitEUR { get { return m_LimitEUR; } }
			public virtual double NormZinsaufwand(double AmountInEUR)
				{
				return AmountInEUR * m_Zinssatz;
				}
			public virtual double UeZinsaufwand(double AmountInEUR)
				{
				return AmountInEUR * m_UeZinssatz;
				}
			protected double m_LimitEUR;
			protected double m_Zinssatz;
			protected double m_UeZinssatz;

			}
		}
	#endregion OnlyDispoZinsaufwandPlanung
	}
