/*
 * Builds in code a graph toolbar with a pointer button, a zoom split button holding zoom-in and
 * zoom-out by two, a zoom combo box and a "go to" drop-down with save and organize entries. The
 * constructor only creates and lays out the items. SetCommands must run afterwards: it attaches
 * the menu items to named commands in CommandAgent.Main and gives the go-to button and the combo
 * box to the ZoomAgent, which fills the box. Localize can then replace the tooltips and the go-to
 * entry texts from a string table.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using Evdavik.Commands;
using Evdavik.GlobalRes;
using Evdavik.Graph.Properties;

namespace Evdavik.Graph
{
    /// <summary>
    /// Dieses ToolStrip kann im Designer nicht erzeugt werden.
    /// Es bekommt in SetCommands den CommandAgent und den ZoomAgent.
    /// </summary>
    public class GraphToolBar : ToolStrip
    {
        private System.Windows.Forms.ToolStripComboBox zoomToBox;
        /// <summary>
        /// Public, so code outside the toolbar can reach the go-to drop-down; SetCommands also
        /// hands it to the ZoomAgent.
        /// </summary>
        public System.Windows.Forms.ToolStripDropDownButton zoomGoToButton;
        private System.Windows.Forms.ToolStripMenuItem goToSaveArea;
        /// <summary>
        /// Public split button; its drop-down holds the two zoom-by-two items created below.
        /// </summary>
        public System.Windows.Forms.ToolStripSplitButton toolZoom;
        private System.Windows.Forms.ToolStripMenuItem toolZoomIn2;
        private System.Windows.Forms.ToolStripMenuItem toolZoomOut2;
        public System.Windows.Forms.ToolStripButton toolPointer;
        /// <summary>
        /// Closes the go-to drop-down after the two fixed entries.
        /// </summary>
        private System.Windows.Forms.ToolStripSeparator goToSeparator;
        private System.Windows.Forms.ToolStripMenuItem gotoOrganizeArea;
        public GraphToolBar()
            : base()
        {
            // Every item is created before any is configured, because the AddRange calls below
            // need the instances.
            this.toolPointer = new System.Windows.Forms.ToolStripButton();
            this.toolZoom = new System.Windows.Forms.ToolStripSplitButton();
            this.toolZoomIn2 = new System.Windows.Forms.ToolStripMenuItem();
            this.toolZoomOut2 = new System.Windows.Forms.ToolStripMenuItem();
            this.zoomToBox = new System.Windows.Forms.ToolStripComboBox();
            this.zoomGoToButton = new System.Windows.Forms.ToolStripDropDownButton();
            this.goToSaveArea = new System.Windows.Forms.ToolStripMenuItem();
            this.gotoOrganizeArea = new System.Windows.Forms.ToolStripMenuItem();
            this.goToSeparator = new System.Windows.Forms.ToolStripSeparator();

            // With Dock None the toolbar keeps the fixed Location (3, 25) and Size 192 x 25 set
            // below; HorizontalStackWithOverflow moves items that do not fit into the overflow
            // menu.
            Dock = System.Windows.Forms.DockStyle.None;
            // Only these four items sit on the bar itself; the zoom-by-two and go-to entries are
            // nested in drop-downs.
            Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
			this.toolPointer,
			this.toolZoom,
			this.zoomToBox,
			this.zoomGoToButton});
            this.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.HorizontalStackWithOverflow;
            this.Location = new System.Drawing.Point(3, 25);
            this.Name = "toolStripGraphTool";
            this.Size = new System.Drawing.Size(192, 25);
            this.TabIndex = 1;
            this.Text = "toolStrip2";
            // 
            // toolPointer
            // 
            this.toolPointer.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            // Images come from the project resources, with Silver pixels drawn transparent.
            this.toolPointer.Image = global::Evdavik.Graph.Properties.Resources.Pointer;
            this.toolPointer.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolPointer.ImageTransparentColor = System.Drawing.Color.Silver;
            this.toolPointer.Name = "toolPointer";
            this.toolPointer.Size = new System.Drawing.Size(23, 22);
            // With an image-only display style this Text is not shown; the user sees the tooltip,
            // which Localize may replace.
            this.toolPointer.Text = "toolStripButton6";
            this.toolPointer.ToolTipText = "Markieren";
            // 
            // toolZoom
            // 
            this.toolZoom.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            // The two zoom-by-two items appear when the arrow part of the split button is opened.
            this.toolZoom.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
			this.toolZoomIn2,
			this.toolZoomOut2});
            this.toolZoom.Image = global::Evdavik.Graph.Properties.Resources.ZoomToolIcon;
            this.toolZoom.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.toolZoom.ImageTransparentColor = System.Drawing.Color.Silver;
            this.toolZoom.Name = "toolZoom";
            this.toolZoom.Size = new System.Drawing.Size(32, 22);
            this.toolZoom.Text = "Zoom";
            this.toolZoom.ToolTipText = "Zoombereich";
            // 
            // toolZoomIn2
            // 
            this.toolZoomIn2.Name = "toolZoomIn2";
            this.toolZoomIn2.Size = new System.Drawing.Size(148, 22);
            // Localize does not touch the two zoom-by-two texts, so they stay as set here.
            this.toolZoomIn2.Text = "Zoom-In x 2";
            // 
            // toolZoomOut2
            // 
            this.toolZoomOut2.Name = "toolZoomOut2";
            this.toolZoomOut2.Size = new System.Drawing.Size(148, 22);
            this.toolZoomOut2.Text = "Zoom-Out x 2";
            // 
            // zoomToBox
            // 
            this.zoomToBox.DropDownHeight = 120;
            this.zoomToBox.DropDownWidth = 45;
            this.zoomToBox.IntegralHeight = false;
            this.zoomToBox.MaxDropDownItems = 10;
            this.zoomToBox.Name = "zoomToBox";
            // The combo box gets no items here; ZoomAgent.FillComboBox fills it in SetCommands.
            this.zoomToBox.Size = new System.Drawing.Size(75, 25);
            // 
            // zoomGoToButton
            // 
            this.zoomGoToButton.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.zoomGoToButton.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
			this.goToSaveArea,
			this.gotoOrganizeArea,
			this.goToSeparator});
            this.zoomGoToButton.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
            this.zoomGoToButton.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.zoomGoToButton.Name = "zoomGoToButton";
            this.zoomGoToButton.Size = new System.Drawing.Size(48, 22);
            // Text-only button; Localize leaves this "go to" caption unchanged.
            this.zoomGoToButton.Text = "go to";
            // 
            // goToSaveArea
            // 
            this.goToSaveArea.Name = "goToSaveArea";
            this.goToSaveArea.Size = new System.Drawing.Size(218, 22);
            this.goToSaveArea.Text = "Ausschnitt Speichern als ...";
            // 
            // gotoOrganizeArea
            // 
            this.gotoOrganizeArea.Name = "gotoOrganizeArea";
            this.gotoOrganizeArea.Size = new System.Drawing.Size(218, 22);
            this.gotoOrganizeArea.Text = "Ausschnitte Organisieren ...";
            // 
            // goToSeparator
            // 
            this.goToSeparator.Name = "goToSeparator";
            this.goToSeparator.Size = new System.Drawing.Size(215, 6);

        }
        /// <summary>
        /// Commands are found by name in CommandAgent.Main; each item is attached with AddItem, so
        /// these four keys must match the names under which the commands are registered.
        /// </summary>
        public void SetCommands(CommandAgent cmd, ZoomAgent zoom)
        {
            CommandAgent.Main["ZoomIn2"].AddItem(toolZoomIn2);
            CommandAgent.Main["ZoomOut2"].AddItem(toolZoomOut2);
            CommandAgent.Main["ZoomSaveAs"].AddItem(goToSaveArea);
            CommandAgent.Main["ZoomOrganize"].AddItem(gotoOrganizeArea);

            // Zoom
            zoom.ZoomGoToButton = zoomGoToButton;
            zoom.FillComboBox(zoomToBox);
        }
        /// <summary>
        /// Replaces two tooltips and the two go-to entry texts with strings looked up by key; all
        /// other captions keep their constructor values.
        /// </summary>
        public void Localize(LocalizedStrings st)
        {
            this.toolPointer.ToolTipText = st["ToolPointer"];
            this.toolZoom.ToolTipText = st["ToolZoom"];
            // goTo
            this.gotoOrganizeArea.Text = st["zoomGoToOrganize"];
            this.goToSaveArea.Text = st["zoomGoToSaveArea"];

        }
    }
}
