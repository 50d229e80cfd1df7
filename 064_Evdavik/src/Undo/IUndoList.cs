namespace Evdavik.Undo
{
  /// <summary>
  /// Base interface for reorderable lists changed by undoable commands.
  /// </summary>
  /// <typeparam name="T">Type of the list items.</typeparam>
  public interface IUndoList<T>
  {
    /// <summary>
    /// Insert an item before another item.
    /// </summary>
    /// <param name="item">Item to insert.</param>
    /// <param name="itembefore">Item before which to insert.</param>
    /// <returns>True if the item was inserted.</returns>
    bool Insert(T item, T itembefore);

    /// <summary>
    /// Insert an item at the given index.
    /// </summary>
    /// <param name="index">Position at which to insert.</param>
    /// <param name="item">Item to insert.</param>
    /// <returns>True if the item was inserted.</returns>
    bool InsertAt(int index, T item);

    /// <summary>
    /// Remove an item.
    /// </summary>
    /// <param name="item">Item to remove.</param>
    /// <returns>True if the item was removed.</returns>
    bool Remove(T item);

    /// <summary>
    /// Position of an item.
    /// </summary>
    /// <param name="item">Item to look for.</param>
    /// <returns>Index of the item, or -1 if it is not in the list.</returns>
    int IndexOf(T item);
  }
}
