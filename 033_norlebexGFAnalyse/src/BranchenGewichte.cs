using System;
using System.Xml;
using System.Xml.Serialization;

namespace norlebex.GFAnalyse
{
  /// <summary>
  /// Enthält das Gewicht für eine Gruppe
  /// </summary>
  [XmlType("branchengewichte")]
  public class BranchenGewichte
  {
    /// <summary>
    /// Gruppenname, für allen SubItems soll nur erste Zahl vor '.' zählen
    /// </summary>
    [XmlAttribute("nr")]
    public string Nr { get; set; }

    /// <summary>
    /// Gruppengewicht auf 100
    /// </summary>
    [XmlAttribute("gewicht")]
    public int Gewicht { get; set; }

    public BranchenGewichte() {
      Nr = "";
      Gewicht = 0;
    }

    public BranchenGewichte(String nr, int gewicht) {
      // Only the number before the first '.' is meant to count as the group.
      this.Nr = nr;
      Gewicht = gewicht;
    }
  }
}
