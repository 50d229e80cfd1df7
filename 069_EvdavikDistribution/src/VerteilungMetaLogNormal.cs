/*
 * Lognormal form of VerteilungMetaNormal that keeps the base behavior except for empty description
 * and formula texts and a NaN expected value.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
// using Evdavik.Base;

namespace Evdavik.Distribution
{
    public class VerteilungMetaLogNormal : VerteilungMetaNormal
    {
        public override string Description(Evdavik.Formatting.INumberConvertible<double> currency)
        {
            return string.Empty;
        }

        public override string HtmlFormula()
        {
            return string.Empty;
        }

        public override double Erwartungswert()
        {
            return Double.NaN;
        }
    }
}
