/*
 * Presents a log-normal distribution. It reuses the mean and spread fields it inherits from
 * IllustrateNormal (ew, Absolute, DevAbsolute, DevRelative) and overrides only the localized
 * description and the HTML formula. The spread is shown either as an absolute amount or as a
 * relative share.
 */
using System.ComponentModel;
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
	[XmlType("LogNormal")]
	public class IllustrateLogNormal : IllustrateNormal
	{
		public override string Description(currency currency)
		{
			string lognormal = Central.Instance.Get<ILocalizeString>(Sole.Translator)["Szenario.LogNormal"];

			// The placeholders are out of order: {1} is the name, {3} the mean, {2} the spread
			// label and {0} the deviation. A relative deviation of 0.125 shows as "12.5%".
			if (this.Absolute)
			{
				return string.Format("{1}, Erwartungswert {3}, {2} {0}", currency.format(this.DevAbsolute),lognormal,Central.Instance.Get<ILocalizeString>(Sole.Translator)["Szenario.Streuung"],currency.format(ew));
			}
			return string.Format("{1}, Erwartungswert {3}, {2} {0:0.#%}", this.DevRelative, lognormal, Central.Instance.Get<ILocalizeString>(Sole.Translator)["Szenario.Streuung"], currency.format(ew));
		}
		public override string HtmlFormula()
		{
			return string.Format("<html>LogN(<span style='font-family:symbol'>{0},{1}</span>)", this.ew, Absolute ? DevAbsolute : DevRelative);
		}
	}
}
