/*
 * Hosts a favourites form inside a toolbar button's drop-down. SetButton builds the drop-down once
 * and must run before it opens. Each opening points the form at the tree view and refreshes it,
 * and a navigation from the form closes the drop-down again.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace HistNav
{
    public class DropDownFavourites
    {
        ToolStripDropDownButton m_tool;
        ToolStripDropDown m_drop;
        FormFavourites m_form;
        TreeView m_treeview;
        public void SetButton(ToolStripDropDownButton tool, TreeView tree)
        {
            m_treeview = tree;
            m_drop = new ToolStripDropDown();
            m_tool = tool;
            m_tool.DropDown = m_drop;
            m_tool.DropDown.Padding = Padding.Empty;
            m_tool.AutoToolTip = false;
            
            m_form = new FormFavourites();
            m_form.Size = new Size(200, 200);
            m_form.NavigatedTo += new FormFavourites.NavigatedToHandler(NavigatedTo);
            ToolStripControlHost host = new ToolStripControlHost(m_form);
            host.Margin = Padding.Empty;
            m_tool.DropDownItems.Add(host);
            m_tool.DropDownOpening += new EventHandler(DropDownOpening);
        }
        public void SetFavourites(FavoriteFolder inventar)
        {
            m_form.FavoriteInventar = inventar;  
        }

        private void DropDownOpening(object sender, EventArgs e)
        {
            // The hosted form is the first drop-down item because SetButton adds exactly one host.
            FormFavourites f=(FormFavourites)((ToolStripControlHost)((ToolStripDropDownButton)sender).DropDownItems[0]).Control;
            f.NavigateTarget = m_treeview;
            f.UpdateTarget();
        }
        private void NavigatedTo(INavigateTarget nt)
        {
            // Closing here dismisses the drop-down once a favourite has been navigated to.
            m_drop.Close();
        }

    }
}
