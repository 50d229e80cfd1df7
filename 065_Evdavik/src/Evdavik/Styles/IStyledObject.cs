/*
 * Node of a styled object tree that exposes its parent, children, sheet and own style, and raises
 * events when its parent or sheet changes.
 */
using System.Collections.Generic;

namespace Evdavik.Styles
{
  public interface IStyledObject
  {
    IEnumerable<IStyledObject> GetChilds();
    IStyledObject GetParent();
    IStyleSheet GetSheet();
    IStyleClass GetStyle();
    event ObjectChangedHandler ParentChanged;
    event ObjectChangedHandler SheetChanged;
  }
}
