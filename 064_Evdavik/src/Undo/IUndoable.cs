#pragma warning disable 1591  // Stop warnings about XML documentation
namespace Evdavik.Undo
{
  using System.Collections;
  
  /// <summary>
  /// Base interface for undoable commands (objects in an CommandStack).
  /// </summary>
  public interface IUndoable
  {
    /// <summary>
    /// Stack containing this object.
    /// </summary>
    CommandStack UndoStack {get; set;}
  }

}
