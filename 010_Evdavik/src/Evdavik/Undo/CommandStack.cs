using System;

using Evdavik.Undo;
using Evdavik.Basics;

namespace Evdavik.Undo
{
    public interface IUndoable
    {
        CommandStack UndoStack { get; set; }
    }
    public interface IReference<T> where T: class
    {
        /// <summary>
        /// Every object ReferenceReplaced method should know how to check what has been replaced
        /// and take decision about its new reference based on details found in arguments.
        /// </summary>
        event EventHandler ReferenceReplaced;
        /// <summary>
        /// Reference may be null and it's up to caller to correctly check and supply a reliable backup
        /// </summary>
        T Reference { get;}
    }
    public interface IUndoList<T>
    {
        /// <summary>
        /// Inserts item before itembefore; the result reports whether the list changed.
        /// </summary>
        bool Insert(T item, T itembefore);
        /// <summary>
        /// Inserts item at the given position; the result reports whether the insert took place.
        /// </summary>
        bool InsertAt(int index, T item);
        /// <summary>
        /// Removes item; the result reports whether anything was removed.
        /// </summary>
        bool Remove(T item);
        /// <summary>
        /// Position of item in the list; -1 when it is not there.
        /// </summary>
        int IndexOf(T item);
    }
    public interface IUndoStack
    {
        /// <summary>
        /// Raised when the object swaps in a different CommandStack, so anyone holding the old
        /// stack can switch to the new one.
        /// </summary>
        event EventHandler UndoStackReplaced;

        CommandStack UndoStack { get;}
    }

}
