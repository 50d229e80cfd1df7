/*
 * Describes a fixed value, hoehe, which is also its mean. The class gives a localized currency
 * description and a plain numeric formula. The setter raises OnPropertyChanged only when the value
 * changes.
 */
using System.Windows.Forms;
using System.Xml.Serialization;

using teldarel.common;

using Evdavik;
using Evdavik.Central;
using Evdavik.Framework;

namespace Evdavik.Distribution
{
	[XmlType("Fix")]
	public class IllustrateFix : Illustration
	{
		protected double m_hoehe;
		public override string Description(currency currency)
		{
			return string.Format("{0} {1}", Central.Instance.Get<ILocalizeString>(Sole.Translator)["Szenario.Fix"], currency.format(hoehe));
		}
		public override string HtmlFormula()
		{
			// Uses the double's default ToString, so the text follows the current culture and
			// ignores the currency format used in Description.
			return m_hoehe.ToString();
		}

		public override double Erwartungswert()
		{
			return hoehe;
		}
		public override bool IsEmpty()
		{
			// Treats NaN the same as zero, because NaN == 0.0 alone would be false.
			return ((hoehe == 0.0) | double.IsNaN(hoehe));
		}

		public double hoehe
		{
			get
			{
				return m_hoehe;
			}
			set
			{
				if (value != m_hoehe)
				{
					m_hoehe = value;
					OnPropertyChanged("hoehe");
				}
			}
		}
	}
}
