/*
 * Style sheet that looks up style classes by name and can have a parent sheet.
 */
namespace Evdavik.Styles
{
  public interface IStyleSheet
  {
    IStyleClass this[string classname] { get; }

    bool Contains(string classname);
    IStyleSheet Parent { get; set; }
    string Label { get; }
  }
}
