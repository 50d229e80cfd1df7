using System;
using System.Linq;
using Evdavik.Aggr;
using Evdavik.Documents;

namespace norlebex.KreditSpiegel
{
	/// <summary>
	/// Options page "Kreditspiegel-ABS": the document's overdraft parameters in the credit mirror's editor
	/// (credit line by the key figure of the first plan year, its style, the threshold, the distribution
	/// method; the ABS credits are judged by the same key figure); each entry goes into the parameters.
	/// </summary>
	public class KreditPage : FormDispoParameter
	{
		private readonly DispoParameter m_param;

		public KreditPage(IFormOptions form, DispoParameter dp)
		{
			m_param = dp;
			AutoScroll = true;
		}

		/// <summary>The formula editors fill their lists when they load, so the parameters are shown after that.</summary>
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);
			var doc = new RDoc(NavBase.Program.CurrentDocument);
			SetCurrency(doc.currency);
			SetDP(m_param, doc.planungen.Length > 0 ? doc.planungen[0] : doc.Jahresabschluesse.letzter(), null); // without the credit line calculator (its own page)
			KontokorrentAktuell.Text = doc.currency.format(doc.Get(KS.Kredite).DispoKredite.kredite.Sum(k => k.nominal));
			MaxLimi.Text = m_param.MaxLimi.ToString("N2");
			MaxLimi.Validated += (s, a) => { if (double.TryParse(MaxLimi.Text, out double v)) m_param.MaxLimi = v; };
		}
	}
}
