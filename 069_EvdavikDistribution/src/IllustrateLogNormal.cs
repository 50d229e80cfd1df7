/*
 * Lognormal variant of IllustrateNormal that reuses its ew, Absolute, DevAbsolute and DevRelative
 * values and only changes the texts.
 */
using System.Windows.Forms;
using System.Xml;
using System.Xml.Serialization;
// using Evdavik.Base;

namespace Evdavik.Distribution
{
    [XmlType("LogNormal")]
    public class IllustrateLogNormal : IllustrateNormal
    {
        /// <summary>
        /// Placeholders are filled out of order: label, expected value, spread label, then the
        /// deviation, formatted as currency when Absolute and otherwise as a percent, e.g. 0.125 as
        /// 12.5%.
        /// </summary>
        public override string Description(Evdavik.Formatting.INumberConvertible<double> currency)
        {
            string pattern = Evdavik.Services._CentralServices.Translator(Central.Instance)["Szenario.LogNormal"];
            if (Absolute)
            {
                return string.Format("{1}, Erwartungswert {3}, {2} {0}", currency.Format(DevAbsolute, false), pattern, Evdavik.Services._CentralServices.Translator(Central.Instance)["Szenario.Streuung"], currency.Format(ew, false));
            }
            else
            {
                return string.Format("{1}, Erwartungswert {3}, {2} {0:0.#%}", DevRelative, pattern, Evdavik.Services._CentralServices.Translator(Central.Instance)["Szenario.Streuung"], currency.Format(ew, false));
            }
        }

        /// <summary>
        /// Shows ew and whichever deviation the Absolute flag selects.
        /// </summary>
        public override string HtmlFormula()
        {
            return string.Format("<html>LogN(<span style='font-family:symbol'>{0},{1}</span>)", ew, this.Absolute ? DevAbsolute : DevRelative);
        }
    }
}
