using System;
using System.Collections.Generic;
using System.CodeDom.Compiler;
using System.Linq;
using System.Diagnostics;
using Evdavik.DropZone;
using Evdavik.Properties;
using Evdavik.Algebra.Optimization;

namespace Evdavik.Sim
{
  /// <summary>
  /// Hier werden einer Periode einer Alternative die Effekte zugeordnet (AddEffect).
  /// </summary>
	[DebuggerDisplay("AlternativePeriod Alt={Alternative} Period={Period}")]
  public class AlternativePeriod : IAuthority, ICompetence
  {
    private readonly EffectList m_effects = new EffectList();

    /// <summary>Parent</summary>
    protected readonly Alternative m_parent;

    protected readonly ResultInitializer m_rini;

    protected readonly ConditionInitializer m_cini;
    /// <summary>Nummer der Perioden</summary>
    protected readonly int m_period;

    protected readonly int m_alternative;

    /// <summary>Kostruktor</summary>
    /// <param name="period">Nummer der Perioden</param>
    /// <param name="alternative">Nummer der Alternative</param>
    /// <param name="parent">Alternative</param>
    public AlternativePeriod(int period, int alternative, Alternative parent)
    {
      this.m_period = period;
      this.m_alternative = alternative;
      this.m_rini = new ResultInitializer(period, alternative);
      this.m_cini = new ConditionInitializer(period, alternative);
      this.m_parent = parent;
    }

    /// <summary>
    /// Gives a new competence object on every call.
    /// </summary>
    public Competence Competence
    {
      get
      {
        return new Competence(Period, m_alternative);
      }
    }

    /// <summary>Nummer der Periode.</summary>
    public int Period
    {
      get
      {
        return m_period;
      }
    }

    /// <summary>Nummer der Alternative.</summary>
    public int Alternative
    {
      get
      {
        return m_alternative;
      }
    }
		/// <summary>
		/// A period belongs to no thread, so -1.
		/// </summary>
		int ICompetence.thread { get { return -1; } }
		int ICompetence.Thread => -1;

    int ICompetence.alternative { get { return m_alternative; } }

    int ICompetence.period { get { return m_period; } }

    public Effect Normalizer
    {
      get
      {
        Effect normtoreturn;
        if (!m_effects.TryGetValue(EffectList.NormalizerKey,out normtoreturn))
        {
          return null;
        }
        return normtoreturn;
      }
      set
      {
        // Only a rank 700 effect can be the normalizer; a second one throws in EffectList.Add.
        if (value.Rank != 700)
        {
          throw new InvalidOperationException();
        }
        AddEffect(value);
      }
    }


    /// <summary>
    /// Die Alternative, zu der diese Periode gehört.
    /// </summary>
    public Alternative Parent
    {
      get
      {
        return m_parent;
      }
    }

    /// <summary>Initialisierer der Ergebnisse.</summary>
    public ResultInitializer ResultInitializer
    {
      get
      {
        return m_rini;
      }
    }

    public ConditionInitializer ConditionInitializer
    {
      get
      {
        return m_cini;
      }
    }

    /// <summary>
    /// Fügt der Periode einen Effekt hinzu.
    /// </summary>
    /// <param name="effect">Effekt</param>
    public void AddEffect(Effect effect)
    {
      if (null == effect)
      {
        throw new ArgumentNullException("AlternativePeriodeffect");
      }
      m_effects.Add(effect);
    }

    public void RemoveEffect(Effect effect)
    {
      // If the effect is missing, IndexOfValue gives -1 and RemoveAt throws.
      m_effects.RemoveAt(m_effects.IndexOfValue(effect));
    }

    public void ClearEffects()
    {
      m_effects.Clear();
    }



		/// <summary>
		/// Fügt alls Effekte einer Periode hinzu.
		/// </summary>
    public void AddEffect(Effect[] effects)
    {
      foreach (Effect e in effects)
      {
        AddEffect(e);
      }
    }

    /// <summary>
    /// Fügt das übergebene Result zu den Effekten hinzu. 
    /// </summary>
    public void AddResult(Effect result)
    {
      if (null == result)
      {
        throw new ArgumentNullException("AlternativePeriodresult");
      }
      // Results must have a rank above 700, so they come after the normalizer.
      if (result.Rank <= 700)
      {
        throw new ArgumentOutOfRangeException("result","Rank of Result < ResultRank");
      }
      m_effects.Add(result);
    }

    /// <summary>Sucht einen Effekt eines Typs.</summary>
    /// <param name="type">gesuchter Typ</param>
    /// <returns>übergibt das erste Ergebnis mit gleichem Typ den übergebenen Typs.</returns>
    public Effect FindEffect(Type type)
    {
      // Search in rank order: the first match is the one with the lowest key.
      return m_effects.Values.FirstOrDefault(type.IsInstanceOfType);
    }

    /// <summary>generic FindEffect Funktion.</summary>
    /// <typeparam name="T">Typ des Ergebnisses.</typeparam>
    /// <returns>das erste Ergebnis vom Typ <typeparamref name="T"/></returns>
    public T FindEffect<T>()
    {
      return m_effects.Values.OfType<T>().FirstOrDefault<T>();
    }

    /// <summary>generic FindEffect Funktion.</summary>
    /// <typeparam name="T">Typ des Ergebnisses.</typeparam>
    /// <param name="condition">weitere Bedingung an den Typ.</param>
    /// <returns>das erste Ergebnis vom Typ <typeparamref name="T"/> das <paramref name="condition"/> entspricht </returns>
    public T FindEffect<T>(Func<T, bool> condition)
    {
      return m_effects.Values.OfType<T>().FirstOrDefault<T>(condition);
    }

    /// <summary>gibt die Ergebnisse in einer Liste zurück.</summary>
    /// <returns>die Ergebnisse in einer Liste zurück.</returns>
    public Effect[] AllEffects
    {
      get
      {
        // Copy in key order; the loops below work on this copy.
        return m_effects.Values.ToArray<Effect>();
      }
    }

    public void InitializeOnce(Effect.Initializer ini, HashSet<Effect> initialized)
    {
      foreach (Effect e in AllEffects)
      {
        if (!initialized.Contains(e))
        {
          e.Initialize(ini);
          initialized.Add(e);
        }
      }
    }

    /// <summary>
    /// Initialisiert alle noch nicht behandelten Effekte der Periode.
    /// </summary>
    /// <param name="ini">Initialisierer</param>
    /// <param name="handled">bereits behandelte Effekte</param>
    public void Initialize(Effect.Initializer ini, HashSet<Effect> handled)
    {
      foreach (Effect e in AllEffects)
      {
        if (!handled.Contains(e))
        {
          e.Initialize(ini);
          handled.Add(e);
        }
      }
    }
    /// <summary>
    /// Lässt alle Effekte der Periode ihre Positionen beanspruchen.
    /// </summary>
    public void Claim(EffectedPositions ep)
    {
      foreach (Effect e in AllEffects)
      {
        ep.Claim(e);
      }
    }

    
    /// <summary>Alle Effekte der Periode ausgeben.</summary>
    /// <returns>Alle Effekte der Periode ausgeben.</returns>
    public override string ToString()
    {
      List<string> lines = new List<string>();

      foreach (Effect e in AllEffects)
      {
        // Separator line of 60 '#' between effects.
        lines.Add(string.Empty.PadRight(60, '#'));
        lines.Add(e.Description);
      }

      return string.Join("\n", lines.ToArray());
    }

		/// <summary>
		/// Liefert alle Effekte der Periode als Aktionsanbieter.
		/// </summary>
		public IEnumerable<IActionProvider> GetProvider(ActionCreateParam param)
		{
      // Every effect must be an IActionProvider, or the cast throws when enumerated.
      return AllEffects.Cast<IActionProvider>();
		}

    public void Dump(IndentedTextWriter writer, List<DumpedEffect> dumpedEffects, int period, int alternative)
    {
      foreach (Effect e in AllEffects)
      {
        bool identic = false;
        // Compares by reference; the same instance in several periods is only referred to.
        foreach (DumpedEffect d in dumpedEffects)
        {
          if (e == d.effect)
          {
            writer.WriteLine("===== {2}: {3}, identic to Period {0} Alternative {1} ",
              d.period,
              d.alternative,
              d.effectID,
              e.Name);
            identic = true;
          }
        }
        if (!identic)
        {
          // The ID is the current list length, so E0, E1, … stay unique in the order they are
          // added.
          writer.WriteLine("***** E{0}: {1}", dumpedEffects.Count, e.Name);
          var Peff = new DumpedEffect();
          Peff.alternative = alternative;
          Peff.period = period;
          Peff.effect = e;
          Peff.effectID = string.Format("E{0}", dumpedEffects.Count);
          dumpedEffects.Add(Peff);
          writer.Indent++;
          e.Dump(writer);
          writer.Indent--;
        }
      }
    }


    void IAuthority.AddLock(string name, int rank)
    {
      // The rank is cut to ushort; values above 65535 wrap around.
      AddEffect(new LockEffect() { LockName = name, Rank = (ushort)rank });
    }
    void IAuthority.AddUnlock(string name, int rank)
    {
      AddEffect(new UnlockEffect() { LockName = name, Rank = (ushort)rank });
    }

    IEnumerable<IExecutive> IAuthority.Executives()
    {
      return this.AllEffects;
    }

    T IAuthority.InitialValue<T>(string name)
    {
      // Periods after the last initial period use the last initial values.
      if (Period >= Parent.orgperiods.Length)
      {
        return Parent.orgperiods[Parent.orgperiods.Length - 1].ItemObject<T>(name);
      }
      return Parent.orgperiods[Period].ItemObject<T>(name);
    }

    bool IAuthority.HasInitialValue(string name)
    {
      // Checks only the template of the first initial period.
      return (null != Parent.orgperiods[0].Template.GetTemplate(name));
    }
  }//eoc
}
