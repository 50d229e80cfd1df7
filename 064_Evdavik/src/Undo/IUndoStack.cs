using System;

namespace Evdavik.Undo
{
  /// <summary>
  /// Object containing a command stack which can be undone.
  /// </summary>
  public interface IUndoStack
  {
    /// <summary>
    /// Command stack containing undoable commands changing this object.
    /// </summary>
    CommandStack UndoStack {get;}

    /// <summary>
    /// Event fired when the command stack is replaced.
    /// </summary>
    event EventHandler UndoStackReplaced;
  }

}
