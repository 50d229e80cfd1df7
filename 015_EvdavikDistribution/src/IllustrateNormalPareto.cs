/*
 * Extends the normal illustration with a Pareto tail, set by a quantile threshold (grenze) and an
 * exponent (potenz). The constructor sets them to 0.05 and 3.0. Description appends both to the
 * base text, and each setter notifies only when the value changes.
 */
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using System.Xml.Serialization;

using teldarel.common;

using Evdavik;
using Evdavik.Algebra;
using Evdavik.Basics;
using Evdavik.Central;
using Evdavik.Controls;
using Evdavik.Framework;

namespace Evdavik.Distribution
{
	[XmlType("NormalPareto")]
	public class IllustrateNormalPareto : IllustrateNormal
	{
		private double m_grenze;
		private double m_potenz;
		public IllustrateNormalPareto()
		{
			m_potenz = 3.0;
			m_grenze = 0.05;
		}

		public override string Description(currency currency)
		{
			// The threshold uses a percent format, so the default 0.05 shows as "5%".
			return string.Format("{0}, ab {1:0.#%}-Quantil Pareto verteilt Potenz ={2}", base.Description(currency), this.grenze, this.potenz);
		}

		public double grenze
		{
			get
			{
				return m_grenze;
			}
			set
			{
				if (m_grenze != value)
				{
					m_grenze = value;
					OnPropertyChanged("grenze");
				}
			}
		}

		public double potenz
		{
			get
			{
				return m_potenz;
			}
			set
			{
				if (m_potenz != value)
				{
					m_potenz = value;
					OnPropertyChanged("potenz");
				}
			}
		}
	}
}
