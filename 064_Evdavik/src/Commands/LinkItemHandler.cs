/*
 * Binds one link string to a click handler that passes it to the shared static OpenLink delegate.
 * The handler does nothing while OpenLink is unset.
 */
using System;

namespace Evdavik.Commands
{
  public class LinkItemHandler
  {
    public delegate void OpenLinkDelegate(string link);
    public static OpenLinkDelegate OpenLink;

    protected string link;

    public LinkItemHandler(string link) => this.link = link;

    public void OnClick(object sender, EventArgs e) => OpenLink?.Invoke(link);
  }
}
