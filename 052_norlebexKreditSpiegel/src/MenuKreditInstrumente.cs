/*
 * Turns an array of MenuInstrument entries into a WinForms context menu bound to one credit. The
 * constructor gives each non-null entry a MenuItem and wraps the item in an MKI, which handles its
 * click; a null entry becomes a separator line. Each click creates a new instrument and adds it to
 * the credit together with the factor inventory that was passed in.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using norlebex.Risikofaktor;
using teldarel.data;

namespace norlebex.KreditSpiegel
{
	public class MenuKreditInstrumente
	{
		protected ContextMenu menu;
        /// <summary>
        /// Keeps the MKI handlers in one place next to the menu whose items they listen to.
        /// </summary>
        protected List<MKI> list = new List<MKI>();
		
		public MenuKreditInstrumente(MenuInstrument[] instr, BaseKredit k, Faktoreninventar fi)
		{
			// Only the credit is checked here; fi is passed on to every MKI without a check.
			if(k == null) throw new ArgumentNullException("Kredit");
			menu = new ContextMenu();
			foreach(MenuInstrument i in instr)
			{
				if(i == null)
				{
					menu.MenuItems.Add("-");
				}
				else
				{
					var m = new MenuItem(i.title);
					list.Add(new MKI(m,i,k,fi));
					menu.MenuItems.Add(m);
				}
			}
		}
		
		protected class MKI
		{
			public Faktoreninventar fi;
			public MenuInstrument i;
			public BaseKredit k;
			public MenuItem m;

            public MKI(MenuItem m, MenuInstrument i, BaseKredit k, Faktoreninventar fi)
			{
				if(m == null) throw new ArgumentNullException("m");
				if(i == null) throw new ArgumentNullException("i");
				if(k == null) throw new ArgumentNullException("k");
				this.m = m;
				this.i = i;
				this.k = k;
				this.fi = fi;

				m.Click += new EventHandler(OnClick);
			}
			protected void OnClick(object sender, EventArgs e)
			{
				// Every click calls the factory again, so each click adds a separate new
				// instrument to the same credit.
				k.AddInstrument(i.creator(k), fi);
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
