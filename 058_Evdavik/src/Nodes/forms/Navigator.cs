/*
 * Builds the navigation page of a tree node: a three-by-three layout centres a column of buttons,
 * one per child node, and clicking a button selects that node in its tree. NavButtonControl
 * rebuilds all its buttons on every SetButtons call. It raises DeleteButton for each old row and
 * CreateButton for each new one, so subscribers can manage the controls they place in a row's
 * extra columns.
 */
using System;
using System.Windows.Forms;
using Evdavik.BaseCtrl;

namespace Evdavik.Nodes.forms
{
    /// <summary>
    /// Navigation page of a navigator node: one button per child node (NavButtonControl1, in
    /// cell 1,1 of TableLayoutPanel1); a click goes to that node. Rows 0 and 2 are free for
    /// subclasses.
    /// </summary>
    public class Navigator : UserControl
    {
        protected TableLayoutPanel TableLayoutPanel1;
        protected NavButtonControl NavButtonControl1;
        private static Navigator m_instance;

        public static Navigator GetInstance => m_instance ?? (m_instance = new Navigator());

        public Navigator()
        {
            // The two 50% columns around the auto-sized middle column centre the buttons
            // horizontally. Row 0 leaves a 20-pixel gap above them and row 2 takes the rest of the
            // height, so the buttons stay near the top.
            TableLayoutPanel1 = new TableLayoutPanel { Dock = DockStyle.Fill, ColumnCount = 3, RowCount = 3 };
            TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50f));
            TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
            TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 50f));
            TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 20f));
            TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.AutoSize));
            TableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Percent, 100f));
            NavButtonControl1 = new NavButtonControl { AutoSize = true };
            TableLayoutPanel1.Controls.Add(NavButtonControl1, 1, 1);
            Controls.Add(TableLayoutPanel1);
        }

        /// <summary>Shows one button for each of the nodes.</summary>
        public virtual void UpdateButtons(TreeNodeCollection nodes)
        {
            NavButtonControl1.SetButtons(nodes);
        }
    }

    /// <summary>
    /// Column of navigation buttons, one row per node; ColumnsPerButton leaves columns right of
    /// each button for what CreateButton adds there.
    /// </summary>
    public class NavButtonControl : UserControl
    {
        public class ButtonArgs
        {
            public int buttonindex;
            public int leftcolumn;
            public int toprow;
        }
        public delegate void CreateButtonEventHandler(ButtonArgs b);
        public delegate void DeleteButtonEventHandler(ButtonArgs b);
        public event CreateButtonEventHandler CreateButton;
        public event DeleteButtonEventHandler DeleteButton;

        public readonly TableLayoutPanel TableLayoutPanel1;
        public int ColumnsPerButton { get; set; } = 1;
        private int m_count;

        public NavButtonControl()
        {
            TableLayoutPanel1 = new TableLayoutPanel { Dock = DockStyle.Fill, AutoSize = true };
            Controls.Add(TableLayoutPanel1);
        }

        public void SetButtons(TreeNodeCollection nodes)
        {
            TableLayoutPanel1.SuspendLayout();
            // Rows are torn down from the last to the first, and each DeleteButton handler runs
            // while its row's button is still in place. Only the button in column 0 is removed and
            // disposed here, so anything a CreateButton handler added to other columns is left to
            // that handler.
            for (int i = m_count - 1; i >= 0; i--)
            {
                DeleteButton?.Invoke(new ButtonArgs { buttonindex = i, leftcolumn = 0, toprow = i });
                var old = TableLayoutPanel1.GetControlFromPosition(0, i);
                if (old != null)
                {
                    TableLayoutPanel1.Controls.Remove(old);
                    old.Dispose();
                }
            }
            m_count = 0;
            // Keeps at least one column, even when ColumnsPerButton is zero or less.
            TableLayoutPanel1.ColumnCount = Math.Max(1, ColumnsPerButton);
            foreach (TreeNode node in nodes)
            {
                var b = new FlatButton<TreeNode>(node.Text, node, 0, 0, 180, 24, m_count) { AutoSize = true, Dock = DockStyle.Fill, Margin = new Padding(7) };
                b.Click += OnButtonClick;
                TableLayoutPanel1.Controls.Add(b, 0, m_count);
                // Raised after the button is placed, with its row as toprow, so the handler can
                // fill that row's columns to the right.
                CreateButton?.Invoke(new ButtonArgs { buttonindex = m_count, leftcolumn = 0, toprow = m_count });
                m_count++;
            }
            // An empty node list still keeps one row.
            TableLayoutPanel1.RowCount = Math.Max(1, m_count);
            TableLayoutPanel1.ResumeLayout();
        }

        private void OnButtonClick(object sender, EventArgs e)
        {
            var node = ((FlatButton<TreeNode>)sender).data;
            // A node that has been taken out of its tree has no TreeView, so the click then does
            // nothing.
            if (node.TreeView != null) node.TreeView.SelectedNode = node;
        }
    }
}
