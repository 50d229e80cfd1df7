/*
 * Models a normal distribution by its expected value ew and a spread. The spread is stored either
 * as an absolute amount or relative to ew, and the Absolute flag selects which. Accessor methods
 * convert between the two forms, and IsFix and IsEmpty test the active form for zero. An XML
 * element "stdabw" is read only through stdabw_ and routed into whichever form is active. Setters
 * raise a notification only on a real change.
 */
#region Using Directives

using System;
using System.Xml;
using System.Xml.Serialization;
using System.Globalization;

#endregion

namespace Evdavik.Distribution
{
  [XmlType("Normal")]
  public class IllustrateNormal : Illustration
  {
    public IllustrateNormal()
      : base()
    {
    }

    public override string Description(Evdavik.Formatting.INumberConvertible<double> currency)
    {
      string norm = Central.Instance.Get<ILocalizeString>(Sole.Translator)["Szenario.Normal"];
      if (Absolute)
      {
        // The placeholders are reordered so the output reads: name, expected value, spread label,
        // then the absolute spread in currency format.
        return String.Format(
          "{1}, Erwartungswert {3}, {2} {0}",
          currency.Format(DevAbsolute),
          norm,
          Central.Instance.Get<ILocalizeString>(Sole.Translator)["Szenario.Streuung"],
          currency.Format(ew));
      }
      else
        return String.Format("{1}, Erwartungswert {3}, {2} {0:0.#%}", DevRelative, norm, Central.Instance.Get<ILocalizeString>(Sole.Translator)["Szenario.Streuung"], currency.Format(ew));
    }

    public override string HtmlFormula()
    {
      return String.Format("<html>N({0},{1})</html>", m_ew, m_Absolute ? m_DevAbsolute : m_DevRelative);
    }

    public override double Erwartungswert()
    {
      return ew;
    }

    public double GetDevAbsolute()
    {
      if (!Absolute)
      {
        // The relative spread is scaled by ew; for example, with ew 200 and DevRelative 0.1 the
        // result is 20.
        return ew * DevRelative;
      }
      else
        return DevAbsolute;
    }

    public double GetDevRelative()
    {
      if (Absolute)
      {
        // With ew at zero no ratio exists, so the method fails instead of dividing by zero.
        if (ew == 0.0)
          throw new InvalidOperationException("relative deviation not computable");
        // For example, with DevAbsolute 30 and ew 150 the result is 0.2.
        return DevAbsolute / ew;
      }
      else
        return DevRelative;
    }

    public double GetDevRelativeSquared()
    {
      double x = GetDevRelative();
      return x * x;
    }

    public override bool IsEmpty()
    {
      return IsFix() && ew == 0.0;
    }

    public bool IsFix()
    {
      // Only the spread of the active mode counts; the value stored for the other mode is ignored.
      return (Absolute && (DevAbsolute == 0.0)) || (!Absolute && (DevRelative == 0.0));
    }

    private bool m_Absolute = false;
    public bool Absolute
    {
      get { return m_Absolute; }
      set
      {
        if (m_Absolute != value)
        {
          m_Absolute = value;
          OnPropertyChanged("Absolute");
        }
      }
    }

    private double m_DevAbsolute = 0.0;
    public double DevAbsolute
    {
      get { return m_DevAbsolute; }
      set
      {
        if (m_DevAbsolute != value)
        {
          m_DevAbsolute = value;
          OnPropertyChanged("DevAbsolute");
        };
      }
    }

    private double m_DevRelative = 0.0;
    public double DevRelative
    {
      get { return m_DevRelative; }
      set
      {
        if (m_DevRelative != value)
        {
          m_DevRelative = value;
          OnPropertyChanged("DevRelative");
        };
      }
    }

    private double m_ew = 0.0;
    public double ew
    {
      get { return m_ew; }
      set
      {
        if (m_ew != value)
        {
          m_ew = value;
          OnPropertyChanged("ew");
        };
      }
    }

    [XmlAnyElement("stdabw")]
    public XmlElement[] stdabw_
    {
      set
      {
        double stdabw;
        // Exactly one element is accepted, parsed with the invariant culture (so "0.2" uses a
        // dot); anything else is silently ignored.
        if ((value!=null) && (value.Length == 1) && Double.TryParse(value[0].InnerText, System.Globalization.NumberStyles.Float, System.Globalization.NumberFormatInfo.InvariantInfo, out stdabw))
        {
          // Absolute and ew must already hold their values when this runs. For example, ew 100
          // with stdabw 0.2 gives DevAbsolute 20, but with ew still 0 the result is 0.
          if (Absolute)
            DevAbsolute = ew * stdabw;
          else
            DevRelative = stdabw;
        }
      }
      // The getter returns null, so nothing is written for this element on serialization.
      get { return null; }
    }

  }
}
