/*
 * Sealed internal marker attribute with no data, whose meaning lies only in being present.
 */
namespace Microsoft.CodeAnalysis
{
  internal sealed class EmbeddedAttribute : System.Attribute
  {
    public EmbeddedAttribute()
    {
    }
  }
}
