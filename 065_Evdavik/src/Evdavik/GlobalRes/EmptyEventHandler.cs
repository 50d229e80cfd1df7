/*
 * Delegate type for events that pass no arguments and return nothing.
 */
namespace Evdavik.GlobalRes
{
  public delegate void EmptyEventHandler();
}
