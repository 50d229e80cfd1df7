using Evdavik;
using System;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;

namespace norlebex.GFAnalyse
{
  /// <summary>
  /// Branchenattraktivität
  /// </summary>
  [XmlRoot("branchenattraktivitaet", IsNullable = true)]
  public class BranchenAttraktivitaet
  {
    [XmlElement("gruppe")]
    public BranchenGruppe[] gruppen;

    public BranchenAttraktivitaet() {
    }

    /// <summary>
    /// Liefert die Frage mit der Nummer 
    /// </summary>
    /// <param name="nr">Nummer der Frage</param>
    /// <returns></returns>
    public BranchenFrage FindFrage(string nr) {
      // Searches every question of every group in order and returns the first whose Nr matches, or
      // null if none does; gruppen must be set, and a null Fragen array in any group throws.
      return gruppen.SelectMany(x => x.Fragen).FirstOrDefault(f => f.Nr == nr);
    }

    /// <summary>
    /// Anzahl der Gesamtfragen
    /// </summary>
    /// <returns></returns>
    public int FragenTotal() {
      // Sums the question counts of all groups; an empty gruppen array gives 0.
      int l=0;
      foreach(BranchenGruppe g in gruppen)
        l+=g.Fragen.Length;
      return l;
    }

    /// <summary>
    /// Gibt zu einer Frage und einer Antwort den Branchenattraktivitätswert zurück
    /// </summary>
    /// <param name="nr">Frage</param>
    /// <param name="opt">Antwort</param>
    /// <returns>Score des Structogramms für diese Frage</returns>
    public float OptionToResult(String nr, int opt) {
      BranchenFrage fr=FindFrage(nr);
      // An unknown question number or an answer index outside the option list gives NaN instead of
      // throwing, so callers must check for NaN.
      if (fr == null || opt<0 || opt>=fr.Options.Length)
        return float.NaN;
      else
        return fr.Options[opt].Value;
    }
  }

  /// <summary>
  /// Implementiert eine Frage zur Branchenattraktivität.
  /// Eine Gruppe ist eine Auflistung von Fragen (nr="1"), bei denen die jeweils 
  /// erste im Baum eines gebildet wird, und die anderen Children setzen. So kann damn nach 
  /// Bedarf weiter verzweigt werden
  /// </summary>
  public class BranchenFrage
  {
    /// <summary>
    /// eindeutige Nr der Frage
    /// </summary>
    [XmlElement("nr")]
    public string Nr { get;set; }
    /// <summary>
    /// Titel oder Überschrift der Frage
    /// </summary>
    [XmlElement("titel")]
    public string Titel { get; set; }

    /// <summary>
    /// Zusatztext zu Frage
    /// </summary>
    [XmlElement("text")]
    public string Text { get; set; }

    /// <summary>
    /// Gewichtung der Frage für Branchenattraktivität
    /// </summary>
    [XmlElement("Gewicht")]
    public int Gewicht { get; set; }

    /// <summary>
    /// Liste der Antwortmöglichkeiten zu dieser Frage
    /// </summary>
    [XmlElement("option")]
    public BranchenOption[] Options { get; set; }

    public BranchenFrage() {

    }
  }

  /// <summary>
  /// Struktogramm für Fragensammlungn dieser Art
  /// </summary>
  [XmlType("branchengruppe")]
  public class BranchenGruppe
  {
    protected BranchenFrage[] m_fragen;

    /// <summary>
    /// für Validierung (nicht wirklich funktionsfähig)
    /// </summary>
    [XmlAttribute("name")]
    public string Name { get; set; }

    /// <summary>
    /// für Validierung
    /// </summary>
    [XmlAttribute("gewicht")]
    public int Gewicht { get; set; }

    /// <summary>
    /// Untergrenze bei 0
    /// </summary>
    public float MinValue { get;set; }

    /// <summary>
    /// Mittelwert
    /// </summary>
    public float MeanValue { get; set; }

    /// <summary>
    /// Obergrenze
    /// </summary>
    public float MaxValue { get; set; }

    /// <summary>
    /// Liste der Fragen in dieser Gruppe
    /// </summary>
    [XmlElement("frage")]
    public BranchenFrage[] Fragen
    {
      get { return m_fragen; }
      set
      {
        m_fragen = value;
        float v0=0, v1=0, v2=0;
        // Each question's options are sorted ascending by Value here, so option index 0 is the
        // lowest and index 4 the highest; every question needs at least five options or this
        // throws.
        foreach(BranchenFrage f in value) {
          Array.Sort(f.Options);
          v0 += f.Options[0].Value;
          v2 += f.Options[2].Value;
          v1 += f.Options[4].Value;
        }
        // The averages are taken over all questions, e.g. lowest values 1 and 3 give MinValue 2;
        // MaxValue comes from index 4 and MeanValue from index 2.
        this.MinValue = v0 / Fragen.Length;
        this.MaxValue = v1 / Fragen.Length;
        this.MeanValue = v2 / Fragen.Length;
      }
    }

    public BranchenGruppe() {

    }

    /// <summary>
    /// Gibt zu einer Frage und einer Antwortnummer den Branchenattraktivitätswert zurück
    /// </summary>
    /// <param name="opt">Antwortnummer in der definierten Reihenfolge</param>
    /// <returns>Score des Structogramms für diese Frage</returns>
    public float OptionToResult(int opt) {
      if (opt < 0 || m_fragen == null || m_fragen.Length == 0)
        return float.NaN;
      // Averages the chosen option over all questions of the group; opt must be below every
      // question's option count.
      return m_fragen.Sum(x => x.Options[opt].Value) / m_fragen.Length;
    }

    /// <summary>
    /// Konvertiert einen Gesamtgruppenscore in eine Note 0-6 oder 1-6
    /// </summary>
    /// <param name="result">Gruppenscore</param>
    /// <returns></returns>
    public float ResultToOption(float result) {
      // Maps a score piecewise onto a grade: MinValue to 0, MeanValue to 2, MaxValue to 4; with
      // Min 1, Mean 3, Max 5 a score of 4 gives 3. Equal bounds divide by zero.
      if (result < MeanValue)
        return 2.0F * (result - MinValue) / (MeanValue - MinValue);
      return 2.0F + 2.0F * (result - MeanValue) / (MaxValue - MeanValue);
    }
  }

  /// <summary>
  /// Eine mögliche Antwort zu einer Struktogrammfrage
  /// Text ist ausgeschrieben die Antwort
  /// Value ist der Wert, den die Antwort für die Branchenattraktivitätsbewertung bringt
  /// </summary>
  [XmlType("branchenoption")]
  public class BranchenOption : IComparable
  {
    /// <summary>
    /// Antworttext / Multilingual!!
    /// </summary>
    [XmlText]
    public string Text { get; set; }

    /// <summary>
    /// Dahintersteckender Wert
    /// </summary>
    [XmlAttribute("value")]
    public float Value { get; set; }

    public BranchenOption() {
    }

    public int CompareTo(object obj) {
      // Comparing with an object that is not a BranchenOption throws; Array.Sort in the group
      // setter relies on this ordering by Value.
      return this.Value.CompareTo(((BranchenOption)obj).Value);
    }
  }
}
