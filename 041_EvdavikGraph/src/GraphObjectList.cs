/*
 * Binding list of graph objects that links each member's repaint request to the list's own
 * AskInvalidate and reports inserts and removals through Inserted and Removed. Inserting
 * subscribes and then repaints the new object; removing repaints it while still subscribed, then
 * unsubscribes. It also offers the insert and remove calls of the undo interface, lookup by OID
 * and the union of members' bounds.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Evdavik.Undo;
using System.Xml.Serialization;

namespace Evdavik.Graph
{
  public class GraphObjectList<T> : BindingList<T>,IUndoList<T> where T:GraphObject
  {
    public delegate void InsertedHandler(GraphObjectList<T> list, GraphObject item, int index);
    public event InsertedHandler Inserted;
    public event InsertedHandler Removed;
    public event GraphObject.AskInvalidateDelegate AskInvalidate;

    protected override void InsertItem(int index, T item)
    {
      item.AskInvalidate += this.OnAskObjectInvalidate;
      // A negative index appends at the end.
      if (index < 0)
      {
        index = Count;
      }
      base.InsertItem(index, item);
      item.InvalidateAll();
      if (Inserted != null)
      {
        Inserted(this, item, index);
      }
    }
    protected override void ClearItems()
    {
      // Clearing unsubscribes each item but neither repaints nor raises Removed.
      foreach (T g in this)
      {
        g.AskInvalidate -= this.OnAskObjectInvalidate;
      }
      base.ClearItems();
    }
    protected override void RemoveItem(int index)
    {
      // Invalidation runs before the item leaves the list, while its AskInvalidate still reaches
      // the list's listeners.
      GraphObject g = (GraphObject)base[index];
      g.InvalidateAll();

      base.RemoveItem(index);
      g.AskInvalidate -= this.OnAskObjectInvalidate;
      if (Removed != null)
      {
        Removed(this, g, index);
      }
    }
    protected override void SetItem(int index, T item)
    {
      // Replacing with the same item does nothing; otherwise handlers move to the new item, with
      // no repaint or event.
      if (item != base[index])
      {
        ((GraphObject)base[index]).AskInvalidate -= this.OnAskObjectInvalidate;
        item.AskInvalidate += this.OnAskObjectInvalidate;
        base.SetItem(index, item);
      }
    }
    bool IUndoList<T>.InsertAt(int index, T item)
    {
        InsertItem(index, item);
        return true;
    }

    bool  IUndoList<T>.Insert(T item, T itemBefore)
    {
        // Inserts in front of itemBefore, or appends when it is null.
        if (itemBefore != null)
        {
            Insert(IndexOf(itemBefore), item);
        }
        else
        {
            Insert(Count, item);

        }
        return true;
    }

    bool IUndoList<T>.Remove(T item)
    {
        RemoveItem(IndexOf(item));
        return true;
    }
      protected void OnAskObjectInvalidate(List<IInvalidatable> listener)
      {
        if (AskInvalidate != null)
        {
          AskInvalidate(listener);
        }
      }
      /// <summary>
      /// Exact, case-sensitive comparison; returns the first match or null.
      /// </summary>
      public T FindById(string id)
      {
           
          foreach (T obj in this)
          {
              if (obj.OID == id)
              {
                  return obj;
              }
          }
          return null;
      }

      public System.Drawing.RectangleF TotalArea()
      {
          System.Drawing.RectangleF totalarea = System.Drawing.RectangleF.Empty;
          bool first = true;
          foreach (GraphObject o in this)
          {
              // The first bounds are taken as they are rather than unioned with Empty, which would
              // pull in the origin; an empty list returns Empty.
              totalarea = first ? o.BoundingRectangle : System.Drawing.RectangleF.Union(totalarea, o.BoundingRectangle);
              first = false;
          }
          return totalarea;
      }

  }
}
