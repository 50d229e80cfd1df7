/*
 * Computes the maximum total bank liabilities for a simulated year from a rating and configured
 * formulas. Initialize must run first to capture templates and accessors, and Claim declares every
 * position that is read. The rating, from the simulated or prior year, selects a band in
 * FormelLtGUI. The result is then combined with the non-dispositive external liabilities according
 * to MaxKreditrahmenStyle.
 */
using System;
using Evdavik.Compiler;
using Evdavik.Properties;
using Evdavik.Sim;
using Evdavik.Sim.Conditions;
using op = Evdavik.Properties.op;

namespace norlebex.KreditSpiegel
{
	public class IlliquiditaetKreditrahmen : AbstractIllquiditaet, ICodeGenerator
	{
		protected readonly LiquiditaetsParameter m_kp;
		private readonly double RatingObergrenze;
		private readonly double RatingUntergrenze;
		/// <summary>
		/// True when smaller rating values are better; the rating and both bounds are then negated
		/// so the same comparisons serve both scales.
		/// </summary>
		private readonly bool Reverse;
		private IReadonlyTemplate template_simjahr;
		private IReadonlyTemplate template_vorjahr;
		private IPropertyAccessor<double> accessor_simjahr;
		private IPropertyAccessor<double> accessor_vorjahr;
		protected IPropertyAccessor<double> i_NonDispoVerbindlichkeitenExtern; // needed only if the maximum is computed otherwise than to pass the formula

		public IlliquiditaetKreditrahmen(LiquiditaetsParameter kp)
		{
			if (kp == null)
				throw new ArgumentNullException("IlliquiditaetKreditrahmen.kp");

			m_kp = kp;

			Reverse = !m_kp.Param.GrossesRatingIsAAA;
			if (Reverse)
			{
				// Example: bounds 2 and 5 become -2 and -5; a rating of 3 becomes -3, which is
				// neither below -5 nor at least -2, so the middle formula applies.
				RatingObergrenze = -m_kp.RatingObergrenze;
				RatingUntergrenze = -m_kp.RatingUntergrenze;
			}
			else
			{
				RatingObergrenze = m_kp.RatingObergrenze;
				RatingUntergrenze = m_kp.RatingUntergrenze;
			}
		}
		#region IValueSource
		public override IValueSource<double> CloneDoubleSource()
		{
			return new IlliquiditaetKreditrahmen(m_kp);
		}
		#endregion
		#region AbstractIllquiditaet
		public override void Initialize(ActionParameter ini)
		{
			base.Initialize(ini);
			template_simjahr = ini.SimTemplate;
			// The accessor uses the template as passed in, while the synonym's inner template is
			// kept for the identity checks in MaxGesamtBankverbindlichkeiten.
			accessor_simjahr = template_simjahr.SafeAccessorOf<double>(m_kp.Param.member);
			var syn = template_simjahr as SynonymReadonlyTemplate;
			if(syn!=null)
			{
				template_simjahr = syn.Inner;
			}
			template_vorjahr = ((teldarel.data.Jahresabschluss)ini.alt.simperiods[0]).Vorjahr.Template;
			accessor_vorjahr = template_vorjahr.SafeAccessorOf<double>(m_kp.Param.member);
			i_NonDispoVerbindlichkeitenExtern = template_simjahr.SafeAccessorOf<double>("NonDispoVerbindlichkeitenExtern");
		}

		public override double MaxGesamtBankverbindlichkeiten(int thread, PropertyProvider simjahr)
		{
			if (simjahr == null)
				throw new ArgumentNullException("simjahr");

			double rating;
			{
				var ratingprovider = m_kp.RatingJahr((teldarel.data.Jahresabschluss)simjahr);
				// The rating source must share one of the two templates captured in Initialize;
				// any other template throws.
				if (template_simjahr == ratingprovider.Template)
					rating = accessor_simjahr[ratingprovider];
				else if (template_vorjahr == ratingprovider.Template)
					rating = accessor_vorjahr[ratingprovider];
				else throw new InvalidProgramException();

				rating = Reverse ? -rating : rating;
			}

			double val = FormelLtGUI(simjahr, rating);

			switch (m_kp.MaxKreditrahmenStyle)
			{
				// Example: formula 100, non-dispositive 30 and MaxKontokorrekt 0 give max(0, 70) +
				// 30 = 100, while formula 20 gives max(0, -10) + 30 = 30. The result never falls
				// below the non-dispositive amount plus MaxKontokorrekt.
				case MaxKreditrahmenStyle.MaxExceptLong:
					{
						var ndv = i_NonDispoVerbindlichkeitenExtern[simjahr];
						return Math.Max(MaxKontokorrekt(thread), val - ndv) + ndv;
					}
				case MaxKreditrahmenStyle.MaxDispo:
					return val + i_NonDispoVerbindlichkeitenExtern[simjahr];
				default: // sic for MaxKreditrahmenStyle.Max
					return val;
			}
		}

		/// <summary>
		/// positive Anteil der Kontokorrentverbindlichkeiten
		/// 
		/// lediglich bei Derivationen von KreditrahmenNode relevant
		/// sind Kontokirrentkredite im Rahmen dieses Abschlusses vorzeitig eingezogen
		/// oder haben in einem der letzten 12 Monate keine Zahlung geschaftet
		/// so ist der dispositive Kreditrahmen aufzuheben
		/// und zusätzlich die langfristigen Verbindlichkeiten zu berücksichtigen
		/// </summary>
		protected virtual double MaxKontokorrekt(int thread)
		{
			return 0; // this implementation has no knowledge of Kontokorrentkredite
		}

		/// <summary>
		/// Berechnung Max Rahmen
		/// </summary>
		private double FormelLtGUI(PropertyProvider simjahr, double rating)
		{
			// The result is never below UntererKreditrahmen: below the lower bound that value is
			// returned directly, otherwise the middle formula is floored at it, and at or above
			// the upper bound the larger of the middle and upper formulas wins.
			if (rating < RatingUntergrenze)
			{
				//Untergrenze KR
				return m_kp.UntererKreditrahmen;
			}
			else
			{
				double FormelMitte = Math.Max(m_kp.UntererKreditrahmen, m_kp.FormelMitte.Formula(simjahr));
				//Rating besser gleich XX
				if (rating >= RatingObergrenze)
				{
					return Math.Max(FormelMitte, m_kp.FormelObergrenze.Formula(simjahr)); //obere Grenze XX
				}
				else
				{
					return FormelMitte;
				}
			}
		}

		public override void Claim(EffectedPositions ep)
		{
			base.Claim(ep);
			ep.Add(m_kp.Param.member, op.Read, 0xffff);
			ep.Add("NonDispoVerbindlichkeitenExtern", op.Read, 0xffff);
			ep.Add(m_kp.FormelObergrenze.UsedPositions, op.Read, 0xffff);
			ep.Add(m_kp.FormelMitte.UsedPositions, op.Read, 0xffff);
		}
		#endregion
		#region ICodeGenerator
		public void GenerateCode(string section, CodingParameter cp)
		{
			cp.writer.WriteLine("///###");
		}

		public void RegisterEnvironment(CodingParameter cp)
		{
		}
		#endregion
	}
}
