/*
 * Supplies the per-year inputs that the WACC, equity-cost and debt-cost calculations read through
 * IWACCParameter, IEKKParameter and IFKKParameter. There are three sources: a plain holder whose
 * public fields the caller fills, a reader that copies one planning year from a property provider
 * at construction, and a reader that fetches simulated means for one year lazily and caches them.
 * Each class serves the same values through its public properties and its explicit interface
 * members, so callers get equal results whichever view they hold.
 */
using System.Windows.Forms;
// using Managers.UWert;
using Evdavik.Aggr;
// using Evdavik.ConfigurableObjects;

namespace norlebex.UWert
{
	/// <summary>
	/// This is a caller-filled holder: apart from the year, every value is a public field that
	/// stays 0 until it is set.
	/// </summary>
	public class WACCParameter : IWACCParameter, IEKKParameter, IFKKParameter
	{
		public readonly int m_year;

		public WACCParameter(int year)
		{
			m_year = year;
		}

		public double m_CE;

		public double m_ebit;
        public double m_eigenkapital;
        public double m_mehrjahresrisikomenge;
        public double m_eigenkapitalquote;
        public double m_fremdkapital;
        public double m_nettobankverbindlichkeiten;
        public double m_pensionsrueckstellungen;
        public double m_verzinslicheVB;
        public double m_zinsaufwand;

        public double CE { get { return m_CE; } }

        public double ebit { get { return m_ebit; } }

        public double eigenkapital { get { return m_eigenkapital; } }

        public double mehrjahresrisikomenge { get { return m_mehrjahresrisikomenge; } }

        public double eigenkapitalquote { get { return m_eigenkapitalquote; } }

        public double fremdkapital { get { return m_fremdkapital; } }

        /// <summary>
        /// The rate is derived, not stored: interest expense over interest-bearing liabilities,
        /// e.g. 50 / 1000 = 0.05. With no liabilities the double division yields infinity or NaN
        /// rather than throwing.
        /// </summary>
        public double fremdkapitalzins { get { return m_zinsaufwand / m_verzinslicheVB; } }

        double IEKKParameter.eigenkapitalquote
		{
			get { return m_eigenkapitalquote; }
		}

		double IFKKParameter.fremdkapitalzins
		{
			get { return m_zinsaufwand / m_verzinslicheVB; }
		}

		double IWACCParameter.CE
		{
			get { return m_CE; }
		}

		double IWACCParameter.ebit
		{
			get { return m_ebit; }
		}

		double IWACCParameter.eigenkapital
		{
			get { return m_eigenkapital; }
		}

        double IWACCParameter.mehrjahresrisikomenge
        {
            get { return m_mehrjahresrisikomenge; }
        }

        double IWACCParameter.fremdkapital
		{
			get { return m_fremdkapital; }
		}

		double IWACCParameter.nettobankverbindlichkeiten
		{
			get { return m_nettobankverbindlichkeiten; }
		}

		double IWACCParameter.pensionsrueckstellungen
		{
			get { return m_pensionsrueckstellungen; }
		}

		double IWACCParameter.VerzinslicheVerbindlichkeiten
		{
			get { return m_verzinslicheVB; }
		}

		int IWACCParameter.year
		{
			get { return m_year; }
		}

		public double nettobankverbindlichkeiten { get { return m_nettobankverbindlichkeiten; } }

		public double pensionsrueckstellungen { get { return m_pensionsrueckstellungen; } }

		public double VerzinslicheVB { get { return m_verzinslicheVB; } }

		public int year { get { return m_year; } }
	}

	public enum EKKParameterRequested
	{
		/// <summary>
		/// None is an alias of none, so both carry value 0 and compare equal.
		/// </summary>
		none, None = none, FirstYear, CurrentYear
	}

	/// <summary>
	/// Holds a snapshot of one planning year. Every value except the multi-year risk quantity is
	/// copied once in the constructor and does not follow later changes to the provider.
	/// </summary>
	public class WACCParamPerYear : IWACCParameter, IEKKParameter, IFKKParameter
    {
        private double m_CE;

        private double m_ebit;

        private double m_eigenkapital;

        private double m_eigenkapitalquote;

        private Risikomengen m_ekb;

        private double m_fremdkapital;

        private double m_fremdkapitalzins;

        private double m_nbv;

        private double m_pensionsrueckstellungen;

        private double m_verzinslicheVB;

        private int m_year;

        public WACCParamPerYear(Risikomengen ekb, int year, Evdavik.Properties.PropertyProvider jahr)
        {
            m_ekb = ekb;
            SetJahr(year, jahr);
        }

        private void SetJahr(int year, Evdavik.Properties.PropertyProvider jahr)
        {
            m_year = year;
            m_eigenkapital = jahr["eigenkapital"];
            m_fremdkapital = jahr["fremdkapital"];
            m_verzinslicheVB = jahr["verzinslicheVerbindlichkeiten"];
            // Pension provisions are read only when the template defines them; otherwise the field
            // keeps 0.
            if (jahr.Template.GetTemplate("pensionsrueckstellungen") != null)
            {
                m_pensionsrueckstellungen = jahr["pensionsrueckstellungen"];
            }
            m_ebit = jahr["EBIT"];
            m_fremdkapitalzins = jahr["impliziterZinssatz"];
            m_nbv = jahr["nettobankverbindlichkeiten"];
            m_CE = jahr["betriebsnotwendigesvermoegenCE"];
            m_eigenkapitalquote = jahr["eigenkapitalquote"];
        }

        public double CE { get { return m_CE; } }

        public double ebit { get { return m_ebit; } }

        public double eigenkapital { get { return m_eigenkapital; } }

        /// <summary>
        /// This value is not cached: each read asks the risk-quantity source for this year, so it
        /// reflects that source's current state.
        /// </summary>
        public double mehrjahresrisikomenge { get { return m_ekb.MehrjahresRisikomenge(m_year); } }

        public double eigenkapitalquote { get { return m_eigenkapitalquote; } }

        public double fremdkapital { get { return m_fremdkapital; } }

        public double fremdkapitalzins { get { return m_fremdkapitalzins; } }

        public double VerzinslicheVerbindlichkeiten { get { return m_verzinslicheVB; } }

        public double nettobankverbindlichkeiten { get { return m_nbv; } }

        public double pensionsrueckstellungen { get { return m_pensionsrueckstellungen; } }

        /// <summary>
        /// Returns the same field as the interest-bearing liabilities above, under another name.
        /// </summary>
        public double verbindlichkeitenVZ { get { return m_verzinslicheVB; } }

        public int year { get { return m_year; } }
    }

	/// <summary>
	/// Reads simulated results for one year on demand. Each figure is fetched from the simulation
	/// only on first access and is then cached in the matching nullable field.
	/// </summary>
	public class WACCParamPerSimYear : IWACCParameter, IEKKParameter, IFKKParameter
    {
		readonly XRisikomengen m_ekb;
		readonly SimResultAlternative m_sim;
		readonly int m_year;

		/// <summary>
		/// Null means "not fetched yet". NaN is cached like any other value, so a missing result is
		/// not looked up again.
		/// </summary>
		double? _ce;
		double? _ebit;
		double? _eigenkapital;
		double? _eigenkapitalquote;
		double? _fremdkapital;
		double? _fremdkapitalzins;
		double? _mehrjahresrisikomenge;
		double? _nettobankverbindlichkeiten;
		double? _pensionsrueckstellungen;
		double? _verzinslicheVerbindlichkeiten;

		/// <summary>
		/// Year 0 is the default, which is also the year FirstYear uses.
		/// </summary>
		public WACCParamPerSimYear(SimResultAlternative sra, XRisikomengen ekb, int year = 0)
		{
			m_ekb = ekb;
			m_year = year;
			m_sim = sra;
		}

		/// <summary>The same results of the first year (the cost of debt "Zinsen" without "Zeitverlauf anpassen").</summary>
		public WACCParamPerSimYear FirstYear => m_year == 0 ? this : new WACCParamPerSimYear(m_sim, m_ekb, 0);

		protected double SimItem(string name)
		{
			// Returns the mean (mw) of the named result for this year. It yields NaN when there is
			// no simulation or no result under that name.
			return m_sim == null ? double.NaN : (m_sim.Result(name, m_year)?.mw ?? double.NaN);
		}

		/// <summary>
		/// The public getters and the explicit interface getters share one cache field per figure,
		/// so whichever is read first does the lookup. For example, reading CE and then
		/// IWACCParameter.CE queries the simulation once.
		/// </summary>
		public double CE { get { return _ce ?? (_ce = SimItem("betriebsnotwendigesVermoegenCE")).Value; } }

        public double ebit { get { return _ebit ?? (_ebit = SimItem("EBIT")).Value; } }

        public double eigenkapital { get { return _eigenkapital ?? (_eigenkapital = SimItem("eigenkapital")).Value; } }

        public double eigenkapitalquote { get { return _eigenkapitalquote ?? (_eigenkapitalquote = SimItem("eigenkapitalquote")).Value; } }

        public double fremdkapital { get { return _fremdkapital ?? (_fremdkapital = SimItem("fremdkapital")).Value; } }

		/// <summary>
		/// This getter is not public; callers reach the interest rate through
		/// IFKKParameter.fremdkapitalzins, which shares the same cache.
		/// </summary>
		double fremdkapitalzins { get { return _fremdkapitalzins ?? (_fremdkapitalzins = SimItem("ImpliziterZinssatz")).Value; } }

		double IEKKParameter.eigenkapitalquote { get { return _eigenkapitalquote ?? (_eigenkapitalquote = SimItem("eigenkapitalquote")).Value; } }

		double IFKKParameter.fremdkapitalzins { get { return _fremdkapitalzins ?? (_fremdkapitalzins = SimItem("ImpliziterZinssatz")).Value; } }

		double IWACCParameter.CE { get { return _ce ?? (_ce = SimItem("betriebsnotwendigesVermoegenCE")).Value; } }

		double IWACCParameter.ebit { get { return _ebit ?? (_ebit = SimItem("EBIT")).Value; } }

		double IWACCParameter.eigenkapital { get { return _eigenkapital ?? (_eigenkapital = SimItem("eigenkapital")).Value; } }
				
		/// <summary>
		/// Unlike the other figures, the risk quantity comes from the EKB part of the risk-quantity
		/// object, not from SimItem, so it is not tied to the simulation being present.
		/// </summary>
		double IWACCParameter.mehrjahresrisikomenge { get { return _mehrjahresrisikomenge ?? (_mehrjahresrisikomenge = m_ekb.EKB.MehrjahresRisikomenge(m_year)).Value; } }

		double IWACCParameter.fremdkapital { get { return _fremdkapital ?? (_fremdkapital = SimItem("fremdkapital")).Value; } }

		double IWACCParameter.nettobankverbindlichkeiten { get { return _nettobankverbindlichkeiten ?? (_nettobankverbindlichkeiten = SimItem("nettobankverbindlichkeiten")).Value; } }

		double IWACCParameter.pensionsrueckstellungen { get { return _pensionsrueckstellungen ?? (_pensionsrueckstellungen = SimItem("pensionsrueckstellungen")).Value; } }

		double IWACCParameter.VerzinslicheVerbindlichkeiten { get { return _verzinslicheVerbindlichkeiten ?? (_verzinslicheVerbindlichkeiten = SimItem("verzinslicheVerbindlichkeiten")).Value; } }

		int IWACCParameter.year { get { return m_year; } }

		public double nettobankverbindlichkeiten { get { return _nettobankverbindlichkeiten ?? (_nettobankverbindlichkeiten = SimItem("nettobankverbindlichkeiten")).Value; } }

		public double pensionsrueckstellungen { get { return _pensionsrueckstellungen ?? (_pensionsrueckstellungen = SimItem("pensionsrueckstellungen")).Value; } }

		public double verbindlichkeitenVZ { get { return _verzinslicheVerbindlichkeiten ?? (_verzinslicheVerbindlichkeiten = SimItem("verzinslicheVerbindlichkeiten")).Value; } }

		public int year { get { return m_year; } }
	}
}
