/*
 * A control that builds one table row per variable-share definition from the catalog
 * configuration, each with a positive and a negative percentage box. The rows are bound to the
 * VarAnteile collections of the PlanParameter assigned through PU. Edits are written into those
 * collections keyed by share name when each box is validated. A static switch shared by all
 * instances shows or hides the asymmetric checkbox and its label through AsymmetricChanged. Rows
 * only exist after OnLoad, so collections set earlier are held in m_pos and m_neg and handed to
 * each line as it is created.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using teldarel.data;
using teldarel.common;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Basics;
using Evdavik.BaseCtrl;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Properties;
using Evdavik.Services;
using Label = System.Windows.Forms.Label;

namespace norlebex.Risiken
{
	public class VariableAnteile : UserControl, ICultureChanged
	{
		#region ExternalSwitch

		/// <summary>
		/// This switch is process-wide and starts as true.
		/// </summary>
		private static bool m_asymmetric = true;

		public delegate void EmptyEventHandler();

		/// <summary>
		/// The static event holds every instance that subscribed in OnLoad until Dispose removes
		/// it.
		/// </summary>
		public static event EmptyEventHandler AsymmetricChanged;

		[ExternalSwitch("Asymmetrisch zulassen")]
		public static bool Asymmetric
		{
			get { return m_asymmetric; }
			set
			{
				// The event is raised on every set, even when the value does not change.
				m_asymmetric = value;
				if (AsymmetricChanged != null)
					AsymmetricChanged();
			}
		}

		#endregion

		private IContainer components;
		public System.Windows.Forms.GroupBox LVariablerAnteilBox;
		internal Label LabelAsym;
		internal System.Windows.Forms.CheckBox UseNegVariablerAnteil;
		private TableLayoutPanel tableLayoutPanel1;
		private ErrorProvider errorProvider1;

		public VariableAnteile()
		{
			InitializeComponent();
		}

		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);

			// In the designer this returns early, so it never touches the catalog and never
			// subscribes to the static event.
			if (DesignMode) return;

			ResourceCulture.Handle(this);

			VariableAnteile.AsymmetricChanged += new EmptyEventHandler(OnAsymmetricChanged);
			// OnAsymmetricChanged only reacts to later changes, so the current switch state is
			// applied here.
			if (!m_asymmetric)
			{
				UseNegVariablerAnteil.Visible = false;
				LabelAsym.Visible = false;
			}

			m_lines = new List<Line>();

			// All shares' variable-share definitions are flattened into one array. A null anywhere
			// in the chain leaves a null, and no rows are built.
			var a = Central.Instance.Catalog().JAConfig()?.Wirkungsdefinition?.Shares?.SelectMany(x => x.varanteile)
				?.ToArray();

			if (DesignMode || a == null) return;

			this.SuspendLayout();
			for(var i = 0; i < a.Length; i++)
			{
				// Row 0 holds the checkbox and its label, so definition i goes to row i+1. For
				// example, the third definition goes to row 3.
				AddLine(a[i], i+1);
			}
			this.ResumeLayout();
		}

		public void OnCultureChanged()
		{
			var l = Central.Instance.Translator();
			LVariablerAnteilBox.Text = l["JA.varAnteil"];
			UseNegVariablerAnteil.Text = l["JA.varAnteil.UseAsym"];
			LabelAsym.Text = l["JA.varAnteil.Asym"];
		}

		public void OnAsymmetricChanged()
		{
			UseNegVariablerAnteil.Visible = m_asymmetric;
			LabelAsym.Visible = m_asymmetric;
		}

		#region Line
		/// <summary>
		/// Each line fills five cells: name, positive box, "%", negative box and "%", in columns 0
		/// to 4, which matches ColumnCount 5.
		/// </summary>
		protected class Line
		{
			protected readonly StringID<VarAnteil> name;
			protected readonly DoubleBox posvaranteil;
			protected readonly DoubleBox negvaranteil;
			protected readonly Label negvarpercent;

			public Line(TableLayoutPanel tpl, ErrorProvider ep, int index, VarAnteilMengeDefinition va)
			{
				var i = 0;
				var l = new Label { Text = va.CurrentLabel, AutoSize = true };
				tpl.Controls.Add(l);
				tpl.SetCellPosition(l, new TableLayoutPanelCellPosition(i++, index));
				name = va.name;

				posvaranteil = new DoubleBox {Size = new System.Drawing.Size(44, 20), ErrorProvider = ep, NumberFormat = teldarel.common.currency.percentoneoptionaldigit};
				posvaranteil.Validated += OnValidatedPosAnteil;
				tpl.Controls.Add(posvaranteil);
				tpl.SetCellPosition(posvaranteil, new TableLayoutPanelCellPosition(i++, index));

				l = new Label { Text = "%", AutoSize = true };
				tpl.Controls.Add(l);
				tpl.SetCellPosition(l, new TableLayoutPanelCellPosition(i++, index));

				negvaranteil = new DoubleBox {Size = new System.Drawing.Size(44, 20), ErrorProvider = ep, NumberFormat = teldarel.common.currency.percentoneoptionaldigit};
				negvaranteil.Validated += OnValidatedNegAnteil;
				tpl.Controls.Add(negvaranteil);
				tpl.SetCellPosition(negvaranteil, new TableLayoutPanelCellPosition(i++, index));

				l = new Label { Text = "%", AutoSize = true };
				negvarpercent = l;
				tpl.Controls.Add(l);
				tpl.SetCellPosition(l, new TableLayoutPanelCellPosition(i++, index));

				NegVarAnteilVisible = m_asymmetric;
			}


			protected void OnValidatedNegAnteil(object sender, EventArgs e)
			{
				// The value is written only if it parses and a collection is bound. The write goes
				// to the entry for this line's share name.
				if (negvaranteil.GetDoubleValue(out double d) && m_neg != null)
					m_neg[name] = d;
			}

			protected void OnValidatedPosAnteil(object sender, EventArgs e)
			{
				if (posvaranteil.GetDoubleValue(out double d) && m_pos != null)
					m_pos[name] = d;
			}

			public bool NegVarAnteilVisible
			{
				get
				{
					return negvaranteil.Visible;
				}
				set
				{
					negvaranteil.Visible = value;
					negvarpercent.Visible = value;
					// Showing the box stores its current value into m_neg, even if the user has
					// not edited it.
					if(value)
						OnValidatedNegAnteil(null, null);
				}
			}
			private VarAnteile m_neg;
			private VarAnteile m_pos;
			public VarAnteile PosVarAnteil
			{
				set
				{
					m_pos = value;
					// A null collection leaves the box's displayed value untouched.
					if (m_pos != null) posvaranteil.DoubleValue = m_pos[name];
				}
			}

			public VarAnteile NegVarAnteil
			{
				set
				{
					m_neg = value;
					if (m_neg != null) negvaranteil.DoubleValue = m_neg[name];
				}
			}
		}
		protected List<Line> m_lines;

		#endregion

		protected VarAnteile m_pos;
		protected VarAnteile m_neg;

		protected PlanParameter m_PU;

		public void AddLine(VarAnteilMengeDefinition va, int index)
		{
			var line = new Line(tableLayoutPanel1, this.errorProvider1, index, va);
			line.PosVarAnteil = m_pos;
			line.NegVarAnteil = m_neg;
			m_lines.Add(line);
			// Row styles are applied by row index. The designer's five styles cover rows 0 to 4,
			// so a style appended here takes effect from row 5 onward.
			this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.AutoSize));
		}

		#region Designer-Unterstützung
		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public VarAnteile PosVarAnteile
		{
			get { return m_pos; }
			set
			{
				m_pos = value;
				if (m_lines != null)
					foreach(var l in m_lines)
						l.PosVarAnteil = value;
			}
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public VarAnteile NegVarAnteile
		{
			get { return m_neg; }
			set
			{
				m_neg = value;
				if (m_lines != null)
					foreach(var l in m_lines)
						l.NegVarAnteil = value;
			}
		}

		/// <summary>
		/// This also runs when the PU setter changes Checked. By then m_PU is already the new
		/// object, so it gets back its own value.
		/// </summary>
		private void UseNegVariablerAnteil_CheckedChanged(object sender, EventArgs e)
		{
			UpdateUseNegVarAnteile();

			if(m_PU != null)
				m_PU.UseNegVariablerAnteil = UseNegVariablerAnteil.Checked;
		}

		protected void UpdateUseNegVarAnteile()
		{
			if (m_lines != null)
				for (var i = 0; i < m_lines.Count; i++)
					m_lines[i].NegVarAnteilVisible = UseNegVariablerAnteil.Checked;

			// This overrides the visibility set by the static switch in OnAsymmetricChanged.
			LabelAsym.Visible = UseNegVariablerAnteil.Checked;
		}

		[Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public PlanParameter PU
		{
			get { return m_PU; }
			set
			{
				// m_PU is assigned first so that the CheckedChanged handler triggered below writes
				// to the new parameter.
				m_PU = value;
				if (value != null)
				{
					this.PosVarAnteile = value.PosVariableAnteile;
					this.NegVarAnteile = value.NegVariableAnteile;
					UseNegVariablerAnteil.Checked = value.UseNegVariablerAnteil;
					// Setting Checked raises CheckedChanged only when the value changes, so the
					// lines are updated explicitly here.
					this.UpdateUseNegVarAnteile();
				}
			}
		}
		#endregion

		protected override void Dispose(bool disposing)
		{
			// A new delegate with the same target and method removes the handler that OnLoad
			// added.
			if (disposing)
				VariableAnteile.AsymmetricChanged -= new EmptyEventHandler(OnAsymmetricChanged);
			if (disposing && components != null)
				components.Dispose();
			base.Dispose(disposing);
		}

		private void InitializeComponent()
		{
			this.components = new Container();
			this.LVariablerAnteilBox = new System.Windows.Forms.GroupBox();
			this.tableLayoutPanel1 = new TableLayoutPanel();
			this.LabelAsym = new Label();
			this.UseNegVariablerAnteil = new System.Windows.Forms.CheckBox();
			this.errorProvider1 = new ErrorProvider(this.components);
			this.LVariablerAnteilBox.SuspendLayout();
			this.tableLayoutPanel1.SuspendLayout();
			((ISupportInitialize)this.errorProvider1).BeginInit();
			this.SuspendLayout();
			//
			// LVariablerAnteilBox
			//
			this.LVariablerAnteilBox.AutoSize = true;
			this.LVariablerAnteilBox.AutoSizeMode = AutoSizeMode.GrowAndShrink;
			this.LVariablerAnteilBox.BackColor = System.Drawing.Color.Transparent;
			this.LVariablerAnteilBox.Controls.Add(this.tableLayoutPanel1);
			this.LVariablerAnteilBox.Dock = DockStyle.Fill;
			this.LVariablerAnteilBox.Location = new System.Drawing.Point(0, 0);
			this.LVariablerAnteilBox.Name = "LVariablerAnteilBox";
			this.LVariablerAnteilBox.Size = new System.Drawing.Size(518, 42);
			this.LVariablerAnteilBox.TabIndex = 3;
			this.LVariablerAnteilBox.TabStop = false;
			this.LVariablerAnteilBox.Text = "variabler Anteil am Umsatz";
			//
			// tableLayoutPanel1
			//
			this.tableLayoutPanel1.AutoSize = true;
			this.tableLayoutPanel1.AutoSizeMode = AutoSizeMode.GrowAndShrink;
			this.tableLayoutPanel1.ColumnCount = 5;
			this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
			this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
			this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
			this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
			this.tableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
			this.tableLayoutPanel1.Controls.Add(this.LabelAsym, 3, 0);
			this.tableLayoutPanel1.Controls.Add(this.UseNegVariablerAnteil, 0, 0);
			this.tableLayoutPanel1.Dock = DockStyle.Fill;
			this.tableLayoutPanel1.Location = new System.Drawing.Point(3, 16);
			this.tableLayoutPanel1.Name = "tableLayoutPanel1";
			this.tableLayoutPanel1.RowCount = 1;
			this.tableLayoutPanel1.RowStyles.Add(new RowStyle());
			this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 23F));
			this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 23F));
			this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 23F));
			this.tableLayoutPanel1.RowStyles.Add(new RowStyle(SizeType.Absolute, 23F));
			this.tableLayoutPanel1.Size = new System.Drawing.Size(512, 23);
			this.tableLayoutPanel1.TabIndex = 30;
			//
			// LabelAsym
			//
			this.LabelAsym.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
			this.LabelAsym.AutoSize = true;
			this.tableLayoutPanel1.SetColumnSpan(this.LabelAsym, 2);
			this.LabelAsym.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, 0);
			this.LabelAsym.Location = new System.Drawing.Point(236, 3);
			this.LabelAsym.Margin = new Padding(3);
			this.LabelAsym.Name = "LabelAsym";
			this.LabelAsym.Size = new System.Drawing.Size(273, 17);
			this.LabelAsym.TabIndex = 35;
			this.LabelAsym.Text = "bei Umsatzrückgang diese Variablen Anteile verwenden:";
			this.LabelAsym.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			//
			// UseNegVariablerAnteil
			//
			this.UseNegVariablerAnteil.AutoSize = true;
			this.tableLayoutPanel1.SetColumnSpan(this.UseNegVariablerAnteil, 3);
			this.UseNegVariablerAnteil.Location = new System.Drawing.Point(3, 3);
			this.UseNegVariablerAnteil.Name = "UseNegVariablerAnteil";
			this.UseNegVariablerAnteil.RightToLeft = RightToLeft.No;
			this.UseNegVariablerAnteil.Size = new System.Drawing.Size(227, 17);
			this.UseNegVariablerAnteil.TabIndex = 35;
			this.UseNegVariablerAnteil.Text = "asymmetrische Variable Anteile verwenden";
			this.UseNegVariablerAnteil.CheckedChanged += new EventHandler(this.UseNegVariablerAnteil_CheckedChanged);
			//
			// errorProvider1
			//
			this.errorProvider1.ContainerControl = this;
			//
			// VariableAnteile
			//
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = AutoScaleMode.Font;
			this.AutoSize = true;
			this.AutoSizeMode = AutoSizeMode.GrowAndShrink;
			this.BackColor = System.Drawing.Color.Transparent;
			this.Controls.Add(this.LVariablerAnteilBox);
			this.DoubleBuffered = true;
			this.Name = "VariableAnteile";
			this.Size = new System.Drawing.Size(518, 42);
			this.LVariablerAnteilBox.ResumeLayout(false);
			this.LVariablerAnteilBox.PerformLayout();
			this.tableLayoutPanel1.ResumeLayout(false);
			this.tableLayoutPanel1.PerformLayout();
			((ISupportInitialize)this.errorProvider1).EndInit();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
