/*
 * A split editor control with a graph pane on top and a property pane below, where the host
 * supplies commands, a shape template, a document and an undo stack. OnLoad builds the tool
 * manager, property pane and graph control, asking the host for the graph control through
 * CreateGraphControl. SetLayers and SetUndoStack store their argument and push it to whichever
 * panes already exist, and OnLoad replays the stored values, so they may be called before or after
 * loading. The property pane raises CreatePropertyControl for each bound property, and the handler
 * picks a custom editor by the property's name or data type.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

using Evdavik.Boxes;
using Evdavik.Properties;

using Evdavik.Commands;
using Evdavik.Undo;
using Evdavik.Graph;
using Evdavik.TimeSeries;
using Evdavik.TimeSeries.Data;

using Evdavik.Tools;
using norlebex.Risikofaktor;

using teldarel.common;

namespace norlebex.Immo {
	public partial class ImmoWindow : System.Windows.Forms.UserControl {
		public delegate void CreateControlHandler(CreateControlArgs args);
		/// <summary>
		/// Raised once in OnLoad; a handler may set CreatedControl, which must be a GraphControl,
		/// otherwise an ImmoGraphControl is used.
		/// </summary>
		public event CreateControlHandler CreateGraphControl;
		protected CommandAgent cmd;
		protected Evdavik.Commands.ZoomAgent zoom;
		protected Evdavik.Undo.UndoAgent undo;
		protected ToolManager m_tools;

		public ImmoWindow() {
			InitializeComponent();
			// The align bar is bound to the shared CommandAgent.Main here, while the graph tool
			// bar is bound to cmd only in OnLoad.
			toolStripAlign.SetCommands(CommandAgent.Main);

			// hack der Zoom-Buttons rauszuwerfen, blöd
			((ToolStrip)toolStripGraphTool).Items.Remove(toolStripGraphTool.zoomGoToButton);
		}

		/// <summary>
		/// Both panes stay null until OnLoad, which is why SetLayers and SetUndoStack check them
		/// before use.
		/// </summary>
		PaneProperties m_prop;
		GraphControl m_graphControl;
		ShapeTemplate m_template;
		public ShapeTemplate ShapeTemplate { get { return m_template; } set { m_template = value; } }

		/// <summary>
		/// Remembers layers passed before loading so OnLoad can apply them once the panes exist.
		/// </summary>
		GraphLayer[] m_layers;
		/// <summary>
		/// Commands and ShapeTemplate must be set before this runs, since cmd goes into the
		/// ToolManager and m_template.tools is read without a null check.
		/// </summary>
		protected override void OnLoad(EventArgs e) {
			base.OnLoad(e);
			if(DesignMode) return;
			zoom = new Evdavik.Commands.ZoomAgent();
			m_tools = new ToolManager(cmd, m_template);
			toolStripGraphTool.SetCommands(cmd, zoom);
			PointerTool pointer = new PointerTool(m_tools, "ToolPointer");
			m_tools.AddTool(pointer, toolStripGraphTool.toolPointer);
			m_tools.AddTool(new ZoomTool(m_tools, "ToolZoom"), toolStripGraphTool.toolZoom);
			m_prop = new PaneProperties();
			if(m_stack != null) ((IUndoable)m_prop).UndoStack = m_stack;
			m_prop.CreatePropertyControl += new BoxedForm.CreatePropertyControlHandler(m_prop_CreatePropertyControl);
			m_prop.PropertyControlActivated += new PaneProperties.PropertyControlActivedHandler(m_prop_PropertyControlActivated);
			m_prop.Dock = DockStyle.Fill;
			splitContainer1.Panel2.Controls.Add(m_prop);

			// Each template tool builds itself against the manager and its button is appended
			// after the pointer and zoom tools.
			foreach(Evdavik.Tools.Tool tool in m_template.tools.tools) {
				tool.CreateTool(m_tools);
				((ToolStrip)toolStripGraphTool).Items.Add(tool.Button);
			}
			// The lookup key must match the name given to the pointer tool above.
			m_tools.Current = m_tools["ToolPointer"];

			var gc = new CreateControlArgs();
			CreateGraphControl?.Invoke( gc );
			if( gc.CreatedControl == null ) {
				gc.CreatedControl = new ImmoGraphControl();
			}

			// The cast throws if a handler supplied a control that is not a GraphControl.
			m_graphControl = (GraphControl)gc.CreatedControl;

			m_graphControl.BackColor = Color.LightYellow;
			m_prop.Shapetemplate = m_template;
			m_graphControl.ShapeTemplate = m_template;


			((IZoomable)m_graphControl).Zoom = 1f;
			m_graphControl.Manager = m_tools;
			((IZoomable)m_graphControl).Agent = zoom;
			gc.CreatedControl.Dock = DockStyle.Fill;

			this.splitContainer1.Panel1.Controls.Add( gc.CreatedControl );
			// Layers and the undo stack are replayed only after the graph control exists, so
			// values set before loading reach it.
			if(m_layers != null) SetLayers(m_layers);

			if( m_stack != null ) {
				m_graphControl.UndoStack = m_stack;
				m_tools.undo = m_stack;
			}
		}

		void m_prop_PropertyControlActivated(DefaultFormInput dfi) {
		}

		/// <summary>
		/// Each matching branch sets pbi.Control and names in ControlProperty the control property
		/// that binds to the data; a property no branch matches leaves pbi unchanged. The Cabinet
		/// check goes by data type and runs first, so a later name match would replace its control.
		/// Editors that read m_doc need SetDocument to have run before the pane asks for them.
		/// </summary>
		void m_prop_CreatePropertyControl(string InputFormName, PropertyBindingInformation pbi, PropertyValueTemplate pvt) {
			if(pvt is not null) {
				if(pvt.DataType == typeof(Evdavik.Distribution.Cabinet)) {
					var ct = new Evdavik.Distribution.CabinetTextControl();
					if(pvt.GetAttribute(Evdavik.Aggr.Tools.TemplateAttributes.FormatAttribute) == "unitless") ct.NumberFormatCluster = new GenericFormatCluster(new currency() { text = "" }); // a number, not an amount
					ct.Dock = DockStyle.Fill;
					pbi.ControlProperty = "Cabinet";
					pbi.Control = ct;
				}
			}
			if(pbi.DataProperty == "Costs") {
				if(pvt == null) {
					throw new InvalidOperationException("unknown Template property 'Costs'");
				}

				CostControl cost = new CostControl();
				cost.Dock = DockStyle.Fill;
				cost.Definitions = m_doc.costdefinitions;
				pbi.ControlProperty = "Costs";

				pbi.Control = cost;
			}
			// Only offered when the risk-factor setup is loaded; an extra "ohne" entry with a null
			// ID is added so the combo can bind a null value.
			if(pbi.DataProperty == "BRWRF" && RFSetup.IsLoaded) {
				CComboBox ctrl = new CComboBox();
				ctrl.DataSource = m_doc.BRWs.Union(new RFDef[] { new RFDef() { m_id = null, group = RFDef.BRW, label = "ohne" } }).ToArray();
				ctrl.DisplayMember = RFDef.DisplayMember;
				ctrl.ValueMember = "ID";
				pbi.Control = ctrl;
				pbi.ControlProperty = "SelectedValue";
			}

			if(pbi.DataProperty == "BuildingCosts") {
				if(pvt == null) {
					throw new InvalidOperationException("unknown Template property 'BuildingCosts'");
				}

				BuildingCostControl cost = new BuildingCostControl();
				cost.Dock = DockStyle.Fill;
				cost.Definitions = m_doc.buildingcostdefinitions;
				pbi.ControlProperty = "Costs";

				pbi.Control = cost;
			}

			if(pbi.DataProperty == "BuildingRisks") {
				if(pvt == null) {
					throw new InvalidOperationException("unknown Template property 'BuildingRisks'");
				}

				BuildingRiskControl risks = new BuildingRiskControl();
				risks.Dock = DockStyle.Fill;
				pbi.ControlProperty = "Risks";

				pbi.Control = risks;
			}

			if(pbi.DataProperty == "shares") {
				if(pvt == null) {
					throw new InvalidOperationException("unknown Template property 'Construction'");
				}

				ConstructionControl con = new ConstructionControl();
				con.Dock = DockStyle.Fill;
				pbi.ControlProperty = "Shares";

				pbi.Control = con;
			}

			if(pbi.DataProperty == "Sales") {
				if(pvt == null) {
					throw new InvalidOperationException("unknown Template property 'Sales'");
				}

				// The risk-factor-aware sales editor replaces the plain one whenever the
				// risk-factor setup is loaded.
				if(RFSetup.IsLoaded) {
					SaleControlRF sales = new SaleControlRF();
					sales.Dock = DockStyle.Fill;
					pbi.ControlProperty = "Sales";

					pbi.Control = sales;
				} else {
					SaleControl sales = new SaleControl();
					sales.Dock = DockStyle.Fill;
					pbi.ControlProperty = "Sales";

					pbi.Control = sales;
				}
			}

			if(pbi.DataProperty == "KnownContracts") {
				if(pvt == null) {
					throw new InvalidOperationException("unknown Template property 'KnownContracts'");
				}

				KnownContractView con = new KnownContractView();
				con.Dock = DockStyle.Fill;
				con.CostDefinitions = m_doc.costdefinitions;
				con.Prototypes = m_doc.prototypes;
				pbi.ControlProperty = "Contracts";
				pbi.Control = con;
			}

			if(pbi.DataProperty == "ContractOpportunities") {
				if(pvt == null) {
					throw new InvalidOperationException("unknown Template property 'ContractOpportunities'");
				}

				OpportunityControl con = new OpportunityControl();
				con.Dock = DockStyle.Fill;
				con.CostDefinitions = m_doc.costdefinitions;
				con.Prototypes = m_doc.prototypes;
				pbi.ControlProperty = "Opportunities";
				pbi.Control = con;
			}

		}

		/// <summary>
		/// The graph's active layer becomes the first one, so an empty array throws in First(); the
		/// property pane gets a freshly built formatter.
		/// </summary>
		protected void SetLayers(GraphLayer[] layers) {
			m_layers = layers;
			if(m_graphControl != null) {
				m_graphControl.SetLayer(m_layers);
				m_graphControl.Layer= layers.First();
			}
			if(m_prop != null) {
				m_prop.SetData(layers, NumberFormatter);
			}
		}


		ImmoDoc m_doc;
		/// <summary>
		/// Seeds the document only when a list is empty, so a document that already carries cost
		/// definitions keeps its own; each built-in entry is copied into a new object.
		/// </summary>
		public void SetDocument(ImmoDoc doc) {
			m_doc = doc;
			// the built-in cost classes of units and buildings, as the document's own copies to edit
			if(doc.costdefinitions.Count == 0)
				foreach(var d in CostDef.Definitions) doc.costdefinitions.Add(new CostDef { cid = d.cid, label = d.label, UStSatz = d.UStSatz, Forwardable = d.Forwardable });
			// Building cost definitions copy cid, label and UStSatz only.
			if(doc.buildingcostdefinitions.Count == 0)
				foreach(var d in BuildingCostDef.Definitions) doc.buildingcostdefinitions.Add(new BuildingCostDef { cid = d.cid, label = d.label, UStSatz = d.UStSatz });
			SetLayers( doc.Layers);
		}

		/// <summary>
		/// Builds a new formatter on every read, registering the named formats currency, percent
		/// and area.
		/// </summary>
		private NumberFormatter NumberFormatter {
			get {
				NumberFormatter n = new NumberFormatter(new teldarel.common.NumberFormats());
				n.NumberFormats.Add(new currency() { name = "currency", text = "€" });
				n.NumberFormats.Add(new currency() { name = "percent", text = "%", exponent = -2 });
				n.NumberFormats.Add(new currency() { name = "area", text = "m²", exponent = -2 });
				return n;
			}
		}

		/// <summary>
		/// Must be assigned before OnLoad, because the tool manager and graph tool bar capture cmd
		/// there.
		/// </summary>
		public CommandAgent Commands { get { return cmd; } set { cmd = value; } }

		CommandStack m_stack;
		/// <summary>
		/// Callable at any time: the stack is kept in m_stack for OnLoad to apply, and passed on at
		/// once to the panes and tool manager that already exist.
		/// </summary>
		public void SetUndoStack(CommandStack stack) {
			m_stack = stack;
			if(m_graphControl != null)
				m_graphControl.UndoStack = stack;
			if(m_tools != null) m_tools.undo = m_stack;
			if(m_prop != null) ((IUndoable)m_prop).UndoStack = stack;
		}


		/// <summary>
		/// Disposes the designer component container, then the base control and its child controls.
		/// </summary>
		protected override void Dispose(bool disposing) {
			if(disposing && (components != null))
				components.Dispose();
			base.Dispose(disposing);
		}

		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent() {
			this.components = new System.ComponentModel.Container();
			ComponentResourceManager resources = new ComponentResourceManager(typeof(ImmoWindow));
			this.toolStripContainer1 = new System.Windows.Forms.ToolStripContainer();
			this.splitContainer1 = new System.Windows.Forms.SplitContainer();
			this.toolStripAlign = new Evdavik.Graph.AlignToolBar();
			this.toolStripGraphTool = new Evdavik.Graph.GraphToolBar();
			this.toolStripButton1 = new System.Windows.Forms.ToolStripButton();
			this.toolStart = new System.Windows.Forms.ToolStripButton();
			this.toolStep = new System.Windows.Forms.ToolStripButton();
			this.toolStripButton3 = new System.Windows.Forms.ToolStripButton();
			this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
			this.toolStripContainer1.ContentPanel.SuspendLayout();
			this.toolStripContainer1.TopToolStripPanel.SuspendLayout();
			this.toolStripContainer1.SuspendLayout();
			((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
			this.splitContainer1.SuspendLayout();
			this.SuspendLayout();

			// toolStripContainer1
			this.toolStripContainer1.ContentPanel.Controls.Add(this.splitContainer1);
			this.toolStripContainer1.ContentPanel.Size = new System.Drawing.Size(682, 469);
			this.toolStripContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.toolStripContainer1.Location = new System.Drawing.Point(0, 0);
			this.toolStripContainer1.Name = "toolStripContainer1";
			this.toolStripContainer1.Size = new System.Drawing.Size(682, 519);
			this.toolStripContainer1.TabIndex = 5;
			this.toolStripContainer1.Text = "toolStripContainer1";
			// 
			// toolStripContainer1.TopToolStripPanel
			// 
			this.toolStripContainer1.TopToolStripPanel.Controls.Add(this.toolStripAlign);
			this.toolStripContainer1.TopToolStripPanel.Controls.Add(this.toolStripGraphTool);
			// 
			// splitContainer1
			// 
			this.splitContainer1.Dock = System.Windows.Forms.DockStyle.Fill;
			this.splitContainer1.Location = new System.Drawing.Point(0, 0);
			this.splitContainer1.Name = "splitContainer1";
			this.splitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
			this.splitContainer1.Size = new System.Drawing.Size(682, 469);
			this.splitContainer1.SplitterDistance = 255;
			this.splitContainer1.TabIndex = 0;
			// 
			// toolStripAlign
			// 
			this.toolStripAlign.Dock = System.Windows.Forms.DockStyle.None;
			this.toolStripAlign.Location = new System.Drawing.Point(3, 0);
			this.toolStripAlign.Name = "toolStripAlign";
			this.toolStripAlign.Size = new System.Drawing.Size(433, 25);
			this.toolStripAlign.TabIndex = 2;
			// 
			// toolStripGraphTool
			// 
			this.toolStripGraphTool.Dock = System.Windows.Forms.DockStyle.None;
			this.toolStripGraphTool.LayoutStyle = ToolStripLayoutStyle.HorizontalStackWithOverflow;
			this.toolStripGraphTool.Location = new System.Drawing.Point(3, 25);
			this.toolStripGraphTool.Name = "toolStripGraphTool";
			this.toolStripGraphTool.Size = new System.Drawing.Size(192, 25);
			this.toolStripGraphTool.TabIndex = 1;
			this.toolStripGraphTool.Text = "toolStrip2";
			// 
			// toolStripButton1
			// 
			this.toolStripButton1.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
			this.toolStripButton1.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton1.Image")));
			this.toolStripButton1.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButton1.Name = "toolStripButton1";
			this.toolStripButton1.Size = new System.Drawing.Size(68, 22);
			this.toolStripButton1.Text = "Simulation";
			// 
			// toolStart
			// 
			this.toolStart.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStart.Image = ((System.Drawing.Image)(resources.GetObject("toolStart.Image")));
			this.toolStart.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.toolStart.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStart.Name = "toolStart";
			this.toolStart.Size = new System.Drawing.Size(24, 24);
			this.toolStart.Text = "toolStripButton1";
			this.toolStart.ToolTipText = "Restart";

			this.toolStep.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStep.Image = ((System.Drawing.Image)(resources.GetObject("toolStep.Image")));
			this.toolStep.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.toolStep.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStep.Name = "toolStep";
			this.toolStep.Size = new System.Drawing.Size(24, 24);
			this.toolStep.Text = "toolStripButton2";
			this.toolStep.ToolTipText = "Single Step";

			this.toolStripButton3.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
			this.toolStripButton3.Image = ((System.Drawing.Image)(resources.GetObject("toolStripButton3.Image")));
			this.toolStripButton3.ImageScaling = System.Windows.Forms.ToolStripItemImageScaling.None;
			this.toolStripButton3.ImageTransparentColor = System.Drawing.Color.Magenta;
			this.toolStripButton3.Name = "toolStripButton3";
			this.toolStripButton3.Size = new System.Drawing.Size(24, 24);
			this.toolStripButton3.Text = "toolStripButton3";
			this.toolStripButton3.ToolTipText = "Play to End";

			// 
			// ImmoWindow
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.toolStripContainer1);
			this.Name = "ImmoWindow";
			this.Size = new System.Drawing.Size(682, 519);

			this.toolStripContainer1.ContentPanel.ResumeLayout(false);
			this.toolStripContainer1.TopToolStripPanel.ResumeLayout(false);
			this.toolStripContainer1.TopToolStripPanel.PerformLayout();
			this.toolStripContainer1.ResumeLayout(false);
			this.toolStripContainer1.PerformLayout();
			((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
			this.splitContainer1.ResumeLayout(false);
			this.ResumeLayout(false);
		}

		private IContainer components;
		private ToolStripContainer toolStripContainer1;
		private System.Windows.Forms.SplitContainer splitContainer1;
		private AlignToolBar toolStripAlign;
		private GraphToolBar toolStripGraphTool;
		private ToolStripButton toolStart;
		private ToolStripButton toolStep;
		private ToolStripButton toolStripButton3;
		private ToolTip toolTip1;
		private ToolStripButton toolStripButton1;
	}
}
