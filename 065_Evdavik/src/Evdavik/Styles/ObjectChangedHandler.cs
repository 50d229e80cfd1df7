/*
 * Callback through which a styled object reports a change, passing itself.
 */
namespace Evdavik.Styles
{
  public delegate void ObjectChangedHandler(IStyledObject sender);
}
