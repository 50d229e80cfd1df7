/*
 * Shows the BrowsableStyles of a single selected GraphObject in a property grid and clears the
 * grid for any other selection. Selector subscribes to the given selection collections in place of
 * the previous ones, and OnCultureChanged updates the pane title.
 */
using System.Windows.Forms;

namespace Evdavik.Graph
{
	public class PaneVisualProperties : UserControl, ICultureChanged
	{
		private System.Windows.Forms.PropertyGrid propertyGrid;
		private System.ComponentModel.IContainer components = null;

		private ISelectableCollection[] m_Selector;

		#region Constructor / Destructor

		public PaneVisualProperties()
		{
			// This call is required by the Windows.Forms Designer.
			InitializeComponent();
			Basics.ResourceCulture.Handle(this);
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(PaneVisualProperties));
			this.propertyGrid = new System.Windows.Forms.PropertyGrid();
			this.SuspendLayout();
			// 
			// propertyGrid
			// 
			this.propertyGrid.Dock = System.Windows.Forms.DockStyle.Fill;
			this.propertyGrid.LineColor = System.Drawing.SystemColors.ScrollBar;
			this.propertyGrid.Location = new System.Drawing.Point(0, 3);
			this.propertyGrid.Name = "propertyGrid";
			this.propertyGrid.Size = new System.Drawing.Size(208, 283);
			this.propertyGrid.TabIndex = 0;
			this.propertyGrid.ToolbarVisible = false;
			// 
			// PaneVisualProperties
			// 
			this.ClientSize = new System.Drawing.Size(208, 289);
			this.Controls.Add(this.propertyGrid);
			this.Name = "PaneVisualProperties";
			this.Padding = new System.Windows.Forms.Padding(0, 3, 0, 3);
			this.Text = "Darstellung";
			this.ResumeLayout(false);

		}
		#endregion
		#endregion

		#region Selector changed event (watchdog)

		private void OnSelectionChanged(ISelectedCollection sender, object[] selection)
		{
			if(selection == null)
			{
				this.propertyGrid.SelectedObject = null;
				return;
			}
			if (selection.Length != 1)
			{
				this.propertyGrid.SelectedObject = null;
				return;
			}
			// The grid is cleared for a null selection, several selected objects, or an object
			// that is not a GraphObject.
			if((selection[0] == null) || (!(selection[0] is GraphObject)))
			{
				this.propertyGrid.SelectedObject = null;
				return;
			}
			this.propertyGrid.SelectedObject = ((GraphObject)selection[0]).BrowsableStyles;
		}
		#endregion

		#region Properties
		public ISelectableCollection[] Selector
		{
			set
			{
				// Array reference comparison; after switching, the grid is cleared by the call
				// with a null selection.
				if(this.m_Selector != value)
				{
					if(m_Selector != null)
					{
						foreach(ISelectableCollection o in m_Selector)
							o.SelectionChanged -= OnSelectionChanged;
					}
					m_Selector = value;
					if(m_Selector != null)
					{
						foreach(ISelectableCollection o in m_Selector)
							o.SelectionChanged += OnSelectionChanged;
					}
					OnSelectionChanged(null,null);
				}
			}
		}
		#endregion

		#region Method: SetDocument
		private void SetDocument(ISelectableCollection[] layers)
		{
			this.Selector = layers;
		}
		#endregion
		#region Culture
		public void OnCultureChanged()
		{
			this.Text = Central.Instance.Get<ILocalizeString>(Sole.Translator)["VisualProperties"];
		}
		#endregion
	}
}
