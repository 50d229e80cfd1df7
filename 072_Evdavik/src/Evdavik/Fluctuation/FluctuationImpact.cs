/*
 * Binds one fluctuation target to the elasticities that act on it, together with a filter that
 * decides per alternative whether the binding applies. Create is the public entry point. It
 * returns null rather than an object when there are no elasticities, so callers must check the
 * result.
 */
using Evdavik.Algebra.Collections;
using Evdavik.Properties;
using System;
using System.Collections.Generic;
using System.Linq;
using Jitter = norlebex.Jitter;

namespace Evdavik.Fluctuation
{
 /// <summary>
 /// beschreibt das setzen einer zufallsschwankenden größe
 /// </summary>
 [System.Diagnostics.DebuggerDisplay("FluctuationImpact {Target} {string.Join(\",\", ApplicableElasticities)}")]
 public class FluctuationImpact : IFluctuationImpact
 {
  /// <summary>
  /// An empty list throws. A null filter becomes one that accepts every alternative.
  /// </summary>
  private FluctuationImpact(StringID<Jitter.Fluct> target, IEnumerable<IElast> elasticities,Func< int,bool> validForAlternative)
  {
   Target = target;
   ApplicableElasticities = elasticities.ToArray();
   m_validForAlternative = validForAlternative ?? (x=>true);
   if (!ApplicableElasticities.Any())
    throw new InvalidOperationException();
  }

  private FluctuationImpact(StringID<Jitter.Fluct> target, params IElast[] elasticities)
  {
   Target = target;
   ApplicableElasticities = elasticities;
  }

  public static FluctuationImpact Create(StringID<Jitter.Fluct> target, IEnumerable< IElast>elasticities,Func<int,bool> validForAlternative)
  {
   // Null or empty elasticities return null instead of throwing.
   if (elasticities == null || !elasticities.Any())
    return null;

   return new FluctuationImpact(target, elasticities, validForAlternative);
  }

  public StringID<Jitter.Fluct> Target { get; }

  public IEnumerable<IElast> ApplicableElasticities { get; }

  /// <summary>
  /// The effect uses this to skip impacts whose filter rejects the stage's alternative number.
  /// </summary>
  public bool ValidForAlternative(int alternative)
  {
   return m_validForAlternative(alternative);
  }

  private Func<int, bool> m_validForAlternative;
 }
}
