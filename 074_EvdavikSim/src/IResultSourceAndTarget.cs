/*
 * Pairs a value source of type T with the result name it targets.
 */
using Evdavik.DropZone;

namespace Evdavik.Sim
{
  internal interface IResultSourceAndTarget<T>
  {
    IValueSource<T> Source { get; }

    IResultName Target { get; }
  }
}
