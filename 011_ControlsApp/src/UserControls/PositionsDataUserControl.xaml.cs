/*
 * Applies the Windows11 theme, then, whenever the tree list view loads data, hides a trailing
 * column headed "Childrens" and right-aligns every column from the third on; an expander event
 * resets one grid column to automatic width.
 */
using System;
using System.Windows;
using System.Windows.Controls;
using Telerik.Windows;
using Telerik.Windows.Controls;
using Telerik.Windows.Controls.GridView;

namespace ControlsApp.UserControls
{
    public partial class PositionsDataUserControl : System.Windows.Controls.UserControl
    {
        public PositionsDataUserControl()
        {
            // Set before InitializeComponent so the controls built from XAML pick up the theme.
            StyleManager.ApplicationTheme = new Windows11Theme();
            InitializeComponent();
        }

        private void RadTreeListView1_DataLoaded(object sender, EventArgs e)
        {
            RadTreeListView treeListView = sender as RadTreeListView;
            // The guard keeps Count - 1 from indexing -1 when there are no columns.
            if (treeListView.Columns.Count > 0)
            {
                // potential remove of duplicated child column at the end of treelist view
                if (treeListView.Columns[treeListView.Columns.Count - 1].Header.ToString() == "Childrens")
                    treeListView.Columns[treeListView.Columns.Count - 1].IsVisible = false;

                // Alignment of Column data
                for (int i = 2; i < treeListView.Columns.Count; i++)
                {
                    // With five columns, indexes 2 to 4 become right-aligned, including a hidden
                    // "Childrens" column, while the first two keep their default alignment.
                    treeListView.Columns[i].TextAlignment = TextAlignment.Right;
                }
            }
        }

        private void radExpander_ResetWidthToAuto(object sender, RadRoutedEventArgs e)
        {
            // Auto makes the column take the width of its content.
            expanderColumn.Width = new GridLength(1, GridUnitType.Auto);
        }
    }
}
