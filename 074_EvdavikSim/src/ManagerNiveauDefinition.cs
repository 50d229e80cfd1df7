/*
 * Holds named quality levels and hands them out by name or in sorted order. NiveauDefinition
 * carries a name, a display header and a tooltip, and orders itself by PreferedIndex.
 * NiveauManager keeps the definitions in a dictionary keyed by name without regard to case. Adding
 * a definition also registers its name as a works-as entry on the first level of the NiveauContent
 * the framework returns, when that content exists and does not already list the name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using Evdavik;
using Evdavik.Sim;

namespace Evdavik.Sim 
{
  /// <summary>
  /// einzelne definition eines Qualitäts-Niveus
  /// </summary>
  public class NiveauDefinition : IComparable
  {
    /// <summary>
    /// tooltip für calculation.xml
    /// </summary> 
    public readonly string ToolTip;
    /// <summary>
    /// bezeichner im programm
    /// </summary>
    public readonly string Name;
    /// <summary>
    /// optische überschrift
    /// </summary>
#pragma warning disable 1591
    public readonly string Header;

    public readonly int PreferedIndex;

    public NiveauDefinition(string name, string header=null, string tooltip=null)
    {
      // A null or empty name is rejected, and so is 'niveau' in any letter case.
      if (string.IsNullOrEmpty(name)) throw new ArgumentException("Niveaudefinition with empty name");
      if (string.Equals(name,"niveau",StringComparison.OrdinalIgnoreCase)) throw new ArgumentException("Niveaudefinition with Name 'Niveau' is invalid");
      Name = name;
      Header = header;
      ToolTip = tooltip;
      if (header == null)
        Header = Name;

    }

    /// <summary>
    /// Orders by PreferedIndex ascending, since the subtraction is negative, zero or positive; a
    /// null argument or one that is not a NiveauDefinition throws.
    /// </summary>
    public int CompareTo(object x)
    {
      return PreferedIndex - ((NiveauDefinition)x).PreferedIndex;
    }
  }



  public class NiveauManager : IEnumerable<NiveauDefinition>
  {
    protected readonly Dictionary<string, NiveauDefinition> Definitions = new Dictionary<string, NiveauDefinition>(StringComparer.InvariantCultureIgnoreCase);

    public void AddDefinition(NiveauDefinition niveau)
    {
      // Dictionary.Add throws ArgumentException for a name already present, compared without
      // regard to case, so the content registration below never runs for a duplicate.
      Definitions.Add(niveau.Name, niveau);

      var Conte2 = Services._Framework.NiveausRequested(Central.Instance) as NiveauContent;
      if (Conte2 != null && Conte2.IndexOf(niveau.Name) < 0)
        Conte2.__Niveaus[0].AddWorksAs(niveau.Name);
    }

    IEnumerator<NiveauDefinition> IEnumerable<NiveauDefinition>.GetEnumerator()
    {
      // Sorts a fresh array on each call, so enumeration follows CompareTo rather than dictionary
      // order and reflects the definitions present at that moment.
      var s = Definitions.Values.ToArray();
      Array.Sort(s);
      return ((IEnumerable<NiveauDefinition>)s).GetEnumerator();
    }

    public System.Collections.IEnumerator GetEnumerator()
    {
      var s = Definitions.Values.ToArray();
      Array.Sort(s);
      return s.GetEnumerator();
    }

#pragma warning restore 1591
    /// <summary>
    /// try return the named niveau definition
    /// </summary>
    /// <param name="name">synonym</param>
    /// <returns>NiveauDefintion</returns>
    /// <exception cref="ArgumentException">wenn der Name nicht vorhanden ist</exception>
    public NiveauDefinition Niveau(String name)
    {
      // The lookup ignores case because the dictionary uses InvariantCultureIgnoreCase.
      if (!Definitions.ContainsKey(name))
        throw new ArgumentException(string.Format("Niveau-Name {0} not definied", name));

      return Definitions[name];
    }



  }
}
