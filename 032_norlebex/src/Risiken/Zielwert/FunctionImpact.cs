/*
 * Turns an x value into function outputs for the Zielwert finders by writing x into a working
 * period and reading the target positions back. SetCurrentPeriod must run first: it binds the x
 * accessor, picks the Ausgleich object and, in the Z classes, binds the target accessors. Each
 * evaluation then resets the period from its original copy, writes x through a SetXValue strategy,
 * applies Ausgleich and reads each ZielwertFunction into ZElement.Y by index. SetXValue writes the
 * value directly, while SetXValueKG reaches it by scaling one position of a KorrelatedGrowth.
 */
namespace norlebex.Risiken.Zielwert
{
	using System;
	using System.Linq;

	using Evdavik;
	using Evdavik.Aggr;
	using Evdavik.Algebra;
	using Evdavik.Properties;

	using teldarel.data;

	using norlebex.Jitter;
	using norlebex.Massnahmen;

	public class SetXValue
	{
		public IPropertyAccessor<double> X { get; set; }

		/// <summary>
		/// X must be bound first, which SetCurrentPeriod does.
		/// </summary>
		public virtual void SetValue(PropertyProvider period, double newvalue) => period[X] = newvalue;
	}

	public class SetXValueKG : SetXValue
	{
		protected readonly KorrelatedGrowth kg;
		protected readonly StringID<Fluct> sch;

		public SetXValueKG(string XName, KorrelatedGrowth kg)
		{
			this.kg = kg;
			// Throws when kg holds no such position.
			sch = kg.ContainsPosition(XName) ?? throw new InvalidOperationException();
		}

		public SetXValueKG(IDType<Prop> XName, KorrelatedGrowth kg)
		{
			this.kg = kg;
			sch = kg.ContainsPosition(XName) ?? throw new InvalidOperationException();
		}

		/// <summary>
		/// Example: a current value of 200 and a new value of 300 give factor 1.5 and target 0; a
		/// current value of 0 and a new value of 50 use base 1000, giving factor 0.05 and target
		/// 1000. kg.Reset runs first so that earlier factors do not carry over.
		/// </summary>
		public override void SetValue(PropertyProvider period, double newvalue)
		{
			kg.Reset();
			double backi = period[X];
			double target = 0;
			if (backi == 0)
				target = backi = 1000;
			kg.SetFaktor(sch, newvalue / backi);
			kg.GrowWithAddition(period, target);
		}
	}

	public abstract class BaseImpactFunction
	{
		internal readonly SetXValue SX;
		protected readonly JAAusgleich m_ausgleich;
		protected JAAusgleich m_currentAusgleich;
		protected ImpactPeriod m_currentPeriod;
		public string AenderungspositionX { get; }

		public BaseImpactFunction(string xname, SetXValue sx, JAAusgleich ausgleich)
		{
			AenderungspositionX = xname ?? throw new ArgumentNullException("xname");
			m_ausgleich = ausgleich;
			SX = sx;
		}
		public ImpactPeriod CurrentPeriod => m_currentPeriod;

		public virtual void SetCurrentPeriod(ImpactPeriod period)
		{
			m_currentPeriod = period;
			PropertyProvider jahr = period.jahr;
			SX.X = jahr.Template.GetSafeTemplate(AenderungspositionX).GetAccessor<double>();
			if (m_ausgleich is DefaultAusgleich)
			{
				// The previous year's template is null when jahr is not a Jahresabschluss or has
				// no Vorjahr.
				var vorjahr = (jahr as Jahresabschluss)?.Vorjahr;
				DefaultAusgleich da = (DefaultAusgleich)m_ausgleich;
				m_currentAusgleich = da.Bank.GetAusgleich((PropertyTemplate)jahr.Template, (PropertyTemplate)vorjahr?.Template);
			}
			else
				m_currentAusgleich = m_ausgleich;
			// In the non-default case this writes into the ausgleich object passed to the
			// constructor, which is reused for every period.
			m_currentAusgleich.fkzins = jahr[Risiken.Positionen.impliziterZinssatz];
		}
		public void SetValue(double newvalue)
		{
			// Resetting first makes each evaluation start from the original data rather than from
			// the previous x.
			Reset();
			SX.SetValue(m_currentPeriod.jahr, newvalue);
			m_currentAusgleich.Ausgleich(m_currentPeriod.jahr);
		}
		public void Reset() => m_currentPeriod.Reset();
	}

	public class ZImpactFunction : BaseImpactFunction, IZielwertfunction
	{
		protected readonly ZielwertFunction[] zielwert;
		private ProviderTemplate m_template;

		public ZImpactFunction(string xname, ZielwertFunction[] yname, SetXValue sx, JAAusgleich ausgleich)
			: base(xname, sx, ausgleich)
		{
			zielwert = yname;
		}

		#region IResultFunction Members

		public void GetFunctionValue(ZElement element)
		{
			SetValue(element.X);
			for (int i = 0; i < zielwert.Length; i++)
			{
				// Y index i matches the zielwert index, which is the same index AnalyseIncrease
				// passes, so FinderStetig's Increase lookups line up.
				element.Y[i] = zielwert[i].GetValue(m_currentPeriod.jahr);
			}
		}
		#endregion

		public override void SetCurrentPeriod(ImpactPeriod period)
		{
			base.SetCurrentPeriod(period);
			ProviderTemplate template = m_currentPeriod.jahr.Template;
			// The accessors depend only on the template, so they are rebound only when it differs
			// from the last one.
			if (template == m_template)
				return;
			m_template = template;
			for (int i = 0; i < zielwert.Length; i++)
				zielwert[i].member = template.GetTemplate(zielwert[i].yName).GetAccessor<double>();
		}

		public Increase[] AnalyseIncrease(ZArray array)
		{
			return zielwert.Select((x, i) => x.AnalyseIncrease(array, i, AenderungspositionX)).ToArray();
		}
	}

	public class ZImpactFunction1 : BaseImpactFunction, IZielwertfunction
	{
		protected readonly ZielwertFunction zielwert;
		private ProviderTemplate m_template;

		public ZImpactFunction1(string xname, ZielwertFunction yname, SetXValue sx, JAAusgleich ausgleich) : base(xname, sx, ausgleich) => zielwert = yname;

		#region IResultFunction Members

		/// <summary>
		/// Single-target variant: the only output lands in Y[0].
		/// </summary>
		public void GetFunctionValue(ZElement element)
		{
			SetValue(element.X);
			element.Y[0] = zielwert.GetValue(m_currentPeriod.jahr);
		}
		#endregion

		public override void SetCurrentPeriod(ImpactPeriod period)
		{
			base.SetCurrentPeriod(period);
			ProviderTemplate template = m_currentPeriod.jahr.Template;
			if (template == m_template)
				return;
			m_template = template;
			zielwert.member = template.GetTemplate(zielwert.yName).GetAccessor<double>();
		}

		public Increase[] AnalyseIncrease(ZArray array)
		{
			return new Increase[] { zielwert.AnalyseIncrease(array, 0, AenderungspositionX) };
		}
	}
}
