/*
 * Holds one XML-serialisable answer in the NORLEBEX namespace: a question number, a business-field
 * number and the chosen answer. Both constructors default antwort to -1, which IsEmpty reads as
 * "not answered".
 */
using Evdavik;
using System.Xml.Serialization;

namespace norlebex.GFAnalyse
{
  // <Antwort nr="1.1.1" sgf="1" antwort="1"/>

  [XmlType("Antwort", Namespace = "NORLEBEX")]
  public class Antwort
  {
    [XmlAttribute]
    public string nr { get; set; }
    [XmlAttribute]
    public int sgf { get; set; }
    [XmlAttribute]
    public int antwort { get; set; }

    public Antwort() {
      antwort = -1;
      sgf = -1;
    }

    public Antwort(string nr, int sgf, int antwort = -1) {
      this.nr = nr;
      this.antwort = antwort;
      this.sgf = sgf;
    }

    public bool IsEmpty() {
      return antwort < 0;
    }
  }


}
