/*
 * Callback that receives the style class and the key of the changed style.
 */
namespace Evdavik.Styles
{
  public delegate void StyleChangedHandler(IStyleClass sender, Style style);
}
