/*
 * Custom formatter that TemplateFormatter hands out for every format type. The format code chooses
 * the output: "I" gives the argument's text, "L" gives its culture label, and "V" looks the
 * argument up as a position of TemplateFormatter.year and formats the value with the template's
 * number style and the currency. A null code falls back to defaultformatter. lastvalue holds the
 * number from a successful "V" call and is NaN after any other call.
 */
using System;

using teldarel.common;

using Evdavik.Aggr;
using Evdavik.Elements.Table;
using Evdavik.Formatting;
using Evdavik.Properties;

namespace norlebex.uprofil
{
  public class LabelFormatter : ICustomFormatter
  {
    public string defaultformatter;
    public double lastvalue;

    #region ICustomFormatter Members

    public string Format(string format1, object arg, IFormatProvider formatProvider)
    {
      if (format1 == null)
        format1 = defaultformatter;

      // Reset on every call, so lastvalue is a number only after a "V" call that found a value.
      lastvalue = double.NaN;

      switch (format1)
      {
        case "I": // just id
          if (arg == null)
            return null;
          else
            return arg.ToString();

        case "L": // just label
          return CulturePositionLabel.GetLabel(arg == null ? null : arg.ToString());

        case "V": // value
          // "V" needs formatProvider to be a TemplateFormatter, or the cast throws.
          var template = ((TemplateFormatter)formatProvider).year.Template.SourceTemplate;
          var details = template.GetTemplate(arg == null ? null : arg.ToString());

          if (details != null)
          {
            var numberFormat = CultureAttributes.NumberStyleFormat(details);
            double value;

            try
            {
              // A failing lookup is turned into NaN, which gives "#ERR" below.
              value = ((TemplateFormatter)formatProvider).year[arg == null ? null : arg.ToString()];
            }
            catch (Exception)
            {
              value = double.NaN;
            }

            if (!double.IsNaN(value))
            {
              lastvalue = value;
              return numberformat.format(value, numberFormat, ((TemplateFormatter)formatProvider).currency);
            }
            else
            {
              return "#ERR";
            }
          }
          else
          {
            // A position without template details prints as an empty string rather than an error.
            return "";
          }
      }

      // An unknown code returns the text of defaultformatter itself, not a formatted argument.
      return defaultformatter;
    }
  }
  #endregion
}
