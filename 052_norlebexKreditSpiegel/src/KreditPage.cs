using System;
using System.ComponentModel;
using System.Linq;
using Evdavik.Aggr;
using Evdavik.Documents;

namespace norlebex.KreditSpiegel
{
	/// <summary>
	/// Options page "Kreditspiegel-ABS": the document's overdraft parameters in the credit mirror's editor
	/// (credit line by the key figure of the first plan year, its style, the threshold, the distribution
	/// method; the ABS credits are judged by the same key figure); each entry goes into the parameters, the
	/// credit-line calculator's weights into the document's TELDAREL.Kreditrahmen.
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
			SetDP(m_param, doc.planungen.Length > 0 ? doc.planungen[0] : doc.Jahresabschluesse.letzter(), doc.Get(teldarel.KRahmen.KR.Kreditrahmen));
			KontokorrentAktuell.Text = doc.currency.format(doc.Get(KS.Kredite).DispoKredite.kredite.Sum(k => k.nominal));
			MaxLimi.Text = m_param.MaxLimi.ToString("N2");
			// the box beside the line (FormLiquiditaetsParameter's) edits the same threshold: this one writes only what is typed into it, and shows what that one takes
			MaxLimi.Validated += (s, a) => { if (MaxLimi.Modified && double.TryParse(MaxLimi.Text, out double v)) m_param.MaxLimi = v; };
			PropertyChangedEventHandler show = (s, a) => { if (a.PropertyName == "MaxLimi") MaxLimi.Text = m_param.MaxLimi.ToString("N2"); };
			m_param.PropertyChanged += show;
			Disposed += (s, a) => m_param.PropertyChanged -= show;
		}
	}
}
