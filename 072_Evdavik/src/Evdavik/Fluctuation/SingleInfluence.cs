/*
 * An influence that names exactly one target position, fixed at construction.
 */
using Evdavik.Properties;
using System.Diagnostics;

namespace Evdavik.Fluctuation
{
 [DebuggerDisplay("SingleInfluence {TargetPosition}")]
 public class SingleInfluence : IInfluence
 {
  public IPosition TargetPosition { get; }

  public SingleInfluence(IPosition target)
  {
   TargetPosition = target;
  }
 }
}
