/*
 * Scales the value of another elasticity impact by the ratio of a reference position to a target
 * position, both read for the current simulation period. Initialize must run before Action,
 * because it resolves the two accessors that Action reads. Claim declares both positions as loads.
 * The value is produced only through Action: FaktorZeroBased and ToCodeString throw, and the
 * combination mode is taken from the inner impact.
 */
using Evdavik.Properties;
using Evdavik.Sim;
using System;

namespace Evdavik.Fluctuation
{
 public class ElasticityImpact2Steps :ElasticityImpact,IActivity
 {
  public ElasticityImpact2Steps(ElasticityImpact inner, IPosition bezugsgroesse, IPosition ziel)
  {
   m_inner = inner;
   m_bezugsgroesse = bezugsgroesse;
   m_zielgroesse = ziel;
  }

  public double Action(ActionParameter param)
  {
   var z=m_ziel[param.simperiod];
   // A target of zero yields 0 instead of a division by zero.
   if (z == 0)
    return 0;
   // An inner value of 0.1, a reference of 200 and a target of 50 give 0.1 * 200 / 50 = 0.4.
   return m_inner.FaktorZeroBased()*m_bezug[param.simperiod]/z;
  }

  private ElasticityImpact m_inner;

  private IPosition m_bezugsgroesse;
  private IPosition m_zielgroesse;
  private IPropertyAccessor<double> m_bezug;
  private IPropertyAccessor<double> m_ziel;

  public void Initialize(ActionParameter param)
  {
   m_bezug = param.SimTemplate.SafeAccessorOf<double>(m_bezugsgroesse);
   m_ziel = param.SimTemplate.SafeAccessorOf<double>(m_zielgroesse);
  }

  public override double FaktorZeroBased()
  {
   throw new NotSupportedException();
  }

  public override string ToCodeString()
  {
   throw new NotSupportedException();
  }

  public void Claim(EffectedPositions ep)
  {
   ep.Add(m_bezugsgroesse.Name, op.Load);
   ep.Add(m_zielgroesse.Name, op.Load);
  }
  public override FaktorCombination Combination => m_inner.Combination;
 }
}
