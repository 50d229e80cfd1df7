/*
 * Toolbar with six row-editing buttons (add, insert before, insert after, delete, move up, move
 * down), using icons taken from a TableToolsIcons resource manager. Once built, the toolbar passes
 * itself to ResourceCulture.Handle. OnCultureChanged sets each tooltip from the central
 * translator, using the same keys as the button Tags.
 */
using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using Evdavik.Basics;
using Evdavik.Services;

namespace Evdavik.Elements.Table
{
	public class TableTools : System.Windows.Forms.ToolBar, ICultureChanged
	{
		private System.Windows.Forms.ImageList toolImages;
		public System.Windows.Forms.ToolBarButton AddLine;
		public System.Windows.Forms.ToolBarButton InsertBefore;
		public System.Windows.Forms.ToolBarButton InsertAfter;
		public System.Windows.Forms.ToolBarButton DeleteLine;
		public System.Windows.Forms.ToolBarButton MoveUp;
		public System.Windows.Forms.ToolBarButton MoveDown;
		private System.ComponentModel.IContainer components;

		public TableTools()
		{
			InitializeComponent();
			// No divider line is drawn along the toolbar's top edge.
			Divider = false;
			ResourceCulture.Handle(this);
		}

		public void OnCultureChanged()
		{
			// The translator is fetched each time, so tooltips follow whichever culture is
			// current.
			ILocalizeString i18n = _CentralServices.Translator(Central.Instance);

			AddLine.ToolTipText= i18n["AddLine"];
			InsertBefore.ToolTipText= i18n["InsertBefore"];
			InsertAfter.ToolTipText= i18n["InsertAfter"];
			DeleteLine.ToolTipText= i18n["DeleteLine"];
			MoveUp.ToolTipText= i18n["MoveUp"];
			MoveDown.ToolTipText= i18n["MoveDown"];
		}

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

		#region Código generado por el Diseñador de componentes
		/// <summary>
		/// Método necesario para admitir el Diseñador. No se puede modificar
		/// el contenido del método con el editor de código.
		/// </summary>
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.Resources.ResourceManager resources = new TableToolsIcons(); // no image file in the sources: drawn (TableToolsIcons.cs)
			this.toolImages = new System.Windows.Forms.ImageList(this.components);
			this.AddLine = new System.Windows.Forms.ToolBarButton();
			this.InsertBefore = new System.Windows.Forms.ToolBarButton();
			this.InsertAfter = new System.Windows.Forms.ToolBarButton();
			this.DeleteLine = new System.Windows.Forms.ToolBarButton();
			this.MoveUp = new System.Windows.Forms.ToolBarButton();
			this.MoveDown = new System.Windows.Forms.ToolBarButton();
			// 
			// toolImages
			// 
			this.toolImages.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit;
			this.toolImages.ImageSize = new System.Drawing.Size(22, 22);
			this.toolImages.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("toolImages.ImageStream")));
			this.toolImages.TransparentColor = System.Drawing.Color.Lime;
			// 
			// AddLine
			// 
			this.AddLine.ImageIndex = 0;
			this.AddLine.Tag = "AddLine";
			// 
			// InsertBefore
			// 
			this.InsertBefore.ImageIndex = 3;
			this.InsertBefore.Tag = "InsertBefore";
			// 
			// InsertAfter
			// 
			this.InsertAfter.ImageIndex = 2;
			this.InsertAfter.Tag = "InsertAfter";
			// 
			// DeleteLine
			// 
			this.DeleteLine.ImageIndex = 1;
			this.DeleteLine.Tag = "DeleteLine";
			// 
			// MoveUp
			// 
			this.MoveUp.ImageIndex = 5;
			this.MoveUp.Tag = "MoveUp";
			// 
			// MoveDown
			// 
			this.MoveDown.ImageIndex = 4;
			this.MoveDown.Tag = "MoveDown";
			// 
			// toolbar
			// 
			this.Buttons.AddRange(new System.Windows.Forms.ToolBarButton[] {
																			   this.AddLine,
																			   this.InsertBefore,
																			   this.InsertAfter,
																			   this.DeleteLine,
																			   this.MoveUp,
																			   this.MoveDown});
			this.ButtonSize = new System.Drawing.Size(22, 22);
			this.Cursor = System.Windows.Forms.Cursors.Default;
			this.ImageList = this.toolImages;
			this.Size = new System.Drawing.Size(100, 59);

		}
		#endregion
	}
}
