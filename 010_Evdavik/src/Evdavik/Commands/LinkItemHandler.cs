/*
 * Click target for link menu entries: it forwards its stored link to the static OpenLink delegate,
 * or does nothing while no delegate is set.
 */
using System;
using System.Windows.Forms;

namespace Evdavik.Commands
{
	public class LinkItemHandler
	{
		public delegate void OpenLinkDelegate(String link);
		public static OpenLinkDelegate OpenLink;
		protected String link;

		public LinkItemHandler(String link)
		{
			this.link = link;
		}

		public void OnClick(object sender, EventArgs e)
		{
			if (OpenLink != null)
			{
				OpenLink(this.link);
			}
		}
	}
}
