/*
 * Contract for a named style class owned by a styled object: style values looked up by Style key,
 * stored values read or written by key, and an event naming each changed style.
 */
using System.Collections.Generic;

namespace Evdavik.Styles
{
  public interface IStyleClass
  {
    void AllValues(Style key, List<IStyleClass> list);
    string ClassName { get; }
    StyleValue GetExtendedValue(Style s);
    StyleValue GetValue(Style s);
    StyleValue NonDefaultGetValue(Style s);
    IStyledObject Owner { get; }
    object StoredStyle(Style s);

    object this[Style s] { get; set; }

    event StyleChangedHandler StyleChanged;
    string Label { get; }
  }
}
