/*
 * Bit flags that mark a style as locked, hidden or inherited; they can be combined.
 */
using System;

namespace Evdavik.Styles
{
  [FlagsAttribute]
  public enum StyleFlag
  {
    locked = 0x1,
    hidden = 0x2,
    inherited = 0x4
  }
}
