namespace Evdavik.Undo
{
  using System;
  
  /// <summary>
  /// Base interface for undo item reference to a reference which must be updated by the undo item,
  /// for example when the object being referred to is replaced or moved.
  /// </summary>
  /// The IUndoList interface is similar but is for reorderable lists.
  /// <typeparam name="T">Type of the object being referenced.</typeparam>
  public interface IReference<T> where T:class
  {
    /// <summary>
    /// Fired when the reference is being replaced.
    /// </summary>
    event EventHandler ReferenceReplaced;
    
    /// <summary>
    /// Return the current reference value (the reference itself remains the same).
    /// </summary>
    T Reference {get;}
  }
}
