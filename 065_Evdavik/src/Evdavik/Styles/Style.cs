/*
 * Key that identifies one style: a struct around a single string.
 */
using System.Diagnostics;

namespace Evdavik.Styles
{
  [DebuggerDisplay("Style {key}")]
  public struct Style
  {
    public string key;
  }
}
