/*
 * Turns the numbered alternatives of an insurance analysis into labels. NumberToName and
 * Alternatives walk the same ordered blocks, chosen by the VWB flags of the document's
 * Versicherungen: mix bundles, two individual-analysis blocks A and B, a second individual block,
 * and per-bundle members for incremental analysis. NumberToName finds the block for one number by
 * subtracting block sizes, while Alternatives lists every entry with its running number.
 * SetDocument must run before NumberToName, because it supplies the document and the wrapped
 * Versicherungen.
 */
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using teldarel.data;
using Evdavik.Formatting;
using Evdavik.Nodes;
using Evdavik.Render;
using Evdavik.Services;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace norlebex.Risiken.Versicherung {
  using AlternativeDescriptions = IEnumerable<AlternativeNamingVersicherung.AlternativeDescription>;

  public class AlternativeNamingVersicherung : IComputedMember<IAlternativeLabel>, IAlternativeLabel
  {
    /// <summary>
    /// Returns the instance itself, so the computed member and the label provider are one object.
    /// </summary>
    public IAlternativeLabel Compute() { return this; }
    IDocument m_doc;

    SafeWrap<Versicherungen> m_versicherungen;

    public static string[] StyleName = new string[] { "ind. Analyse", "ind. Versicherungsanalyse", "incrementelle Analyse" };

    public int DefaultCount { get { return 6; } }

    /// <summary>
    /// With 2 mixes, flags Standard and VWB1 and 3 items: numbers 0 and 1 give the mix labels, 2
    /// gives the A label of item 0, 5 gives the B label of item 0, and 8 passes every block and
    /// returns "8".
    /// </summary>
    public string NumberToName(int number, FormatGrading grading)
    {
      var tr = _CentralServices.Translator(Central.Instance);
      var vbm = new VersicherungsBuendelManager();
      StringBuilder dupnames = new StringBuilder();
      var eb = vbm.NichtLeereNichtDoppelteBuendel(m_doc, DefaultCount, dupnames);
      int mixCount = eb.MixCount;

      var versicherungen = m_versicherungen.Content;
      int jump = number;
      // No flags are treated as Standard, and that flag is written back to the wrapped
      // Versicherungen object.
      if (versicherungen.VWB == VWBStyle.None)
        versicherungen.VWB = VWBStyle.Standard;
      // Mix labels come first whenever Standard or VWB3 is set.
      if (versicherungen.VWB.HasFlag(VWBStyle.Standard) || versicherungen.VWB.HasFlag(VWBStyle.VWB3))
      {
        if (number < mixCount)
          return $"Mix {number}";
        number -= mixCount;
      }
      if (versicherungen.VWB.HasFlag(VWBStyle.VWB1))
      {
        if (number < versicherungen.items.Length)
          return StyleName[0] + "A " + versicherungen.items[number].MixMemberName;
        number -= versicherungen.items.Length;
        if (number < versicherungen.items.Length)
          return StyleName[0] + "B " + versicherungen.items[number].MixMemberName;
        number -= versicherungen.items.Length;
      }
      if (versicherungen.VWB.HasFlag(VWBStyle.VWB2))
      {
        if (number < versicherungen.items.Length)
          return StyleName[1] + " " + versicherungen.items[number].MixMemberName;
        number -= versicherungen.items.Length;
      }
      if (versicherungen.VWB.HasFlag(VWBStyle.VWB3))
      {
        for (int i = 0; i < mixCount; i++)
        {
          var bündel = eb[i];
          if (number < bündel.Length)
            return $"{StyleName[2]} Mix {i} {(bündel[number].member as IMixMember)?.MixMemberName}";
          number -= bündel.Length;
        }
      }
      // jump holds the unchanged input, so a number beyond every block is returned as its own
      // digits.
      return jump.ToString();
    }

    [System.Diagnostics.DebuggerDisplay("Alternative {Variante} '{Label}' {Buendel} {VID}")]
    public class AlternativeDescription
    {
      public int Alternative; // unique number 
      public char Variante;
      public string Label;
      public int VID; // nur wenn nötig           
      public int Buendel; // Index in VersicherungsBuendel ( -1 if default/automatic)                   
    }

    /// <summary>
    /// Alternative is set to the list's count before each Add, so it always equals the entry's
    /// position. Variante marks the block: C for an empty mix bundle, F for a filled one, A and B
    /// for the two passes over items, D for the second individual block and E for each Versicherung
    /// in a bundle; individual entries use Buendel -1.
    /// </summary>
    public static AlternativeDescriptions Alternatives(IDocument doc, Versicherungen versicherungen, FormatGrading grading)
    {
      var descriptions = new List<AlternativeDescription>();
      var tr = _CentralServices.Translator(Central.Instance);
      var vbm = new VersicherungsBuendelManager();
      StringBuilder dupnames = new StringBuilder();
      var eb = vbm.NichtLeereNichtDoppelteBuendel(doc, 6, dupnames);
      int mixCount = eb.MixCount;

      var print = versicherungen;
      var risiken = new RisikoDocument(doc);
      if (print.VWB == VWBStyle.None)
        print.VWB = VWBStyle.Standard;
      if (print.VWB.HasFlag(VWBStyle.Standard) || print.VWB.HasFlag(VWBStyle.VWB3))
      {
        for (int i = 0; i < mixCount; i++)
        {
          descriptions.Add(new AlternativeDescription() {
            Alternative = descriptions.Count
          , Buendel = i
          , Label = $"Mix {i}"
          , Variante = eb[i].IsEmpty ? 'C' : 'F'
          });
        }
      }

      if (print.VWB.HasFlag(VWBStyle.VWB1))
      {
        for (int i = 0; i < print.items.Length; i++)
          descriptions.Add(new AlternativeDescription() {
            Alternative = descriptions.Count
          , Buendel = -1
          , Label = StyleName[0] + " " + print.items[i].MixMemberName
          , Variante = 'A'
          , VID = print.items[i].vid
          });
        // Second pass over the same items with identical labels, told apart only by Variante 'B'.
        for (int i = 0; i < print.items.Length; i++)
          descriptions.Add(new AlternativeDescription() {
            Alternative = descriptions.Count
          , Buendel = -1
          , Label = StyleName[0] + " " + print.items[i].MixMemberName
          , Variante = 'B'
          , VID = print.items[i].vid
          });
      }
      if (print.VWB.HasFlag(VWBStyle.VWB2))
      {
        for (int i = 0; i < print.items.Length; i++)
          descriptions.Add(new AlternativeDescription() {
            Alternative = descriptions.Count
          , Buendel = -1
          , Label = StyleName[1] + " " + print.items[i].MixMemberName
          , Variante = 'D'
          , VID = print.items[i].vid
          });
      }
      if (print.VWB.HasFlag(VWBStyle.VWB3))
      {
        for (int i = 0; i < mixCount; i++)
        {
          foreach (teldarel.data.Versicherung s in eb[i].Instrumente.OfType<teldarel.data.Versicherung>())
            descriptions.Add(new AlternativeDescription() {
              Alternative = descriptions.Count
            , Buendel = i
            , Label = $"{StyleName[2]} Mix {i} {s.MixMemberName}"
            , Variante = 'E'
            , VID = s.vid
            });
        }
      }

      return descriptions;
    }

    /// <summary>
    /// Must be called before NumberToName, which reads both fields.
    /// </summary>
    public void SetDocument(IDocument doc)
    {
      m_doc = doc;
      m_versicherungen = RI.Versicherungen.Wrap(m_doc);
    }
  }
}
