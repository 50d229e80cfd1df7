/*
 * Connects the fluctuation set stored under the context key "PU" to the simulation.
 * CreateComponent fetches the set and builds a single FluctuationImpactEffect, and CreateEffects
 * later adds that same instance to the period it is given, so CreateComponent must run first. Also
 * declares the abstract elasticity-impact contract and a plain fluctuation made of a name and its
 * influences.
 */
using Evdavik.Properties;
using Evdavik.Sim;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using Jitter = norlebex.Jitter;

namespace Evdavik.Fluctuation
{
 public static class Ftx
 {
  public static readonly SimContextMember<FluctuationSet> Planungsunsicherheiten = "PU";
 }

 public class FluctuationComponent:SimComponent
 {
  public override void CreateComponent(SimSetup setup)
  {
   // A missing set throws here at setup, before any effect is created.
   var fs = setup.Context.Get(Ftx.Planungsunsicherheiten) ??
            throw new System.InvalidOperationException("Schwankungsset PU undefined");

   m_effect = new FluctuationImpactEffect(fs);
  }

  protected FluctuationImpactEffect m_effect;

  public override void CreateEffects(SimSetup setup, AlternativePeriod ini)
  {
   ini.AddEffect(m_effect);
  }
 }

 /// <summary>
 /// Each impact reports a zero-based value and how that value is combined (Add or Mul) with the
 /// other impacts on the same target.
 /// </summary>
 public abstract class ElasticityImpact
 {
  /// <summary>
  /// berechnet den relativen einfluss des jitterwertes.
  /// Verwendet faktoren, die dem wert 1 entsprechen
  /// </summary>
  public abstract double FaktorZeroBased();

  public abstract string ToCodeString();

  public abstract FaktorCombination Combination { get; }
 }

 [DebuggerDisplay("SimpleFluctuation {Name}")]
 public class SimpleFluctuation : IFluctuation
 {
  public SimpleFluctuation(StringID<Jitter.Fluct> name, IEnumerable<IInfluence> influences)
  {
   this.Name = name;
   // ToArray copies the sequence, so later changes to the caller's collection are not seen.
   Influences = influences.ToArray();
  }

  public StringID<Jitter.Fluct> Name { get; }

  public IInfluence[] Influences { get; }

  /// <summary>
  /// Negative values are allowed unless a subclass overrides this.
  /// </summary>
  public virtual bool AllowNegative => true;
 }

}
