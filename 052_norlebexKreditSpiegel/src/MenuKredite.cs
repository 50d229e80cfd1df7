/*
 * Turns an array of MenuKredit entries into a WinForms context menu that adds new credits to one
 * credit inventory. A null entry becomes a separator, and any other entry gets a MenuItem whose
 * click is handled by an MKI.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using teldarel.data;

namespace norlebex.KreditSpiegel
{
	public class MenuKredite
	{
		protected List<MKI> list = new List<MKI>();
		protected ContextMenu menu = new ContextMenu();

		protected class MKI
		{
			public MenuKredit i;
			public Kreditinventar k;
			public MenuItem m;

			/// <summary>
			/// Unlike the MKI in MenuKreditInstrumente, this constructor checks none of its
			/// arguments.
			/// </summary>
			public MKI (MenuItem m, MenuKredit i, Kreditinventar k)
			{
				this.m = m;
				this.i = i;
				this.k = k;

				m.Click +=new EventHandler(OnClick);
			}
			protected void OnClick(object sender, EventArgs e)
			{
				// Each click builds a new credit, adds it to the inventory, and activates it only
				// after it has been added.
				var kr = i.creator();
				k.AddKredit(kr);
				kr.OnActivate();
			}
		}
	
		public MenuKredite (MenuKredit[] kr, Kreditinventar ki)
		{
			foreach(MenuKredit k in kr)
			{
				if(k == null)
				{
					menu.MenuItems.Add("-");
				}
				else
				{
					var m = new MenuItem(k.title);
					list.Add(new MKI(m,k,ki));
					menu.MenuItems.Add(m);
				}
			}
		}
		
		public ContextMenu ContextMenu
		{
			get 
			{
				return menu;
			}
		}
	}
}
