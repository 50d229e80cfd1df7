/*
 * Extends the triangular distribution with a Rest share, a fraction left free at both extreme
 * values. The share is appended to the base description and formula, raises a change notification
 * only when it actually changes, and adds its own range checks to the base validation.
 */
#region Using directives

using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Xml.Serialization;
using Evdavik.Basics;

#endregion Using directives

namespace Evdavik.Distribution
{
  /// <summary>
  /// Repräsentation der Triangular-Verteilung
  /// </summary>
  [XmlType("TriangularRest")]
  public class IllustrateDreieckRest : IllustrateDreieck
  {

    /// <summary>
    /// Description for the scenario history
    /// </summary>
    public override string Description(Evdavik.Formatting.INumberConvertible<double> currency)
    {
      // The 0.#% format scales Rest by 100, so 0.125 prints as "12.5%" and 0.05 as "5%".
      return String.Format("{0} {1}={2:0.#%}", base.Description(currency), Central.Instance.Get<ILocalizeString>(Sole.Translator)["Szenario.Dreieck.Rest"], Rest);
    }

    public override string HtmlFormula()
    {
      // In the symbol font "D" renders as a Greek Delta; Rest appears here as a raw fraction such
      // as 0.1, not as a percentage.
      return String.Format("<html><span style='font-family:symbol'>D</span>({0},{1},{2};{3})</html>", Min, Mod, Max, m_Rest);
    }

    #region Properties

    private double m_Rest;
    /// <summary>
    /// Freibleibender Restanteil in beiden Extremwerten
    /// </summary>
    public double Rest
    {
      get { return m_Rest; }
      set
      {
        if (m_Rest != value)
        {
          m_Rest = value;
          OnPropertyChanged("Rest");
        };
      }
    }

    #endregion Properties

    #region Methoden

    public override string Validate()
    {
      System.Collections.Generic.List<string> errors = new System.Collections.Generic.List<string>();
      errors.Add(base.Validate());
      // Rest must lie in [0, 0.5]; each bound it violates adds one message to the base result.
      if (Rest < 0) errors.Add("Rest < 0");
      if (Rest > 0.5) errors.Add("Rest > 50%");
      return string.Join("\r\n", errors.ToArray());
    }




    #endregion Methoden

  }
}
