/*
 * Shows one row per dispenser of a ConstantSimulation built from the frame, document and voting,
 * with one editable numeric column per simulation year holding the vote values, and runs that
 * simulation on request. The caller sets Document, Frame and Voting and then calls SetData to
 * rebuild the grid. The CellEndEdit handler writes each edited value back into the shared Voting,
 * which the next simulation reads. The update button runs a simulation with an optional loop
 * condition taken from the three boxes, waits for it, and passes the per-year buffer to boxJA.
 * When AutoDraw is set, it also overwrites the year cells with the drawn poll values.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Aggr;
using Evdavik.Destiny;
using Evdavik.Aggr.Tools;
using Evdavik.Services;
using Evdavik.Compiler;
// using Evdavik.Destiny.Services;
using Evdavik.Documents;
using Evdavik.Fluctuation;

namespace norlebex.Risiken
{
	public class DispenserControl : UserControl
	{
		private IDocument m_document = null;
		private string m_frame = null;
		private Voting m_voting = null;

		private System.ComponentModel.IContainer components;
		private System.Windows.Forms.DataGridView grid;
		private System.Windows.Forms.SplitContainer splitContainer1;
		private System.Windows.Forms.Button buttonUpdate;
		private FormJahresabschluss boxJA;
		private System.Windows.Forms.CheckBox boxAutoDraw;
		private System.Windows.Forms.ComboBox BoxPosition;
		private System.Windows.Forms.ComboBox BoxOperator;
		private Evdavik.BaseCtrl.DoubleBox BoxOperand;
		internal System.Windows.Forms.ErrorProvider errorProvider1;

		public DispenserControl()
		{
			InitializeComponent();

			// The leading entry has an empty name, so choosing "<ohne>" makes Run skip the loop
			// condition.
			List<SupportedResult> data = new List<SupportedResult>();
			data.Add( new SupportedResult( string.Empty, "<ohne>" ) );
			data.AddRange(
				Central.Instance.GlobalTemplates().simtemplate.SourceTemplate.GetTemplates()
					.Where( pvt => TemplateAttributes.AllowResult(pvt) )
					.Select( pvt => new SupportedResult( pvt.Name, TemplateAttributes.Label(pvt) ) )
			);
			BoxPosition.DataSource = data;
			BoxPosition.DisplayMember = "label";
			BoxPosition.ValueMember = "name";

			// Run matches these exact strings in its switch, so both places must change together.
			BoxOperator.Items.Add( "<" );
			BoxOperator.Items.Add( "=" );
			BoxOperator.Items.Add( ">" );
		}

		public Voting Voting
		{
			get { return m_voting; }
			set { m_voting = value; }
		}

		public string Frame
		{
			get { return m_frame; }
			set { m_frame = value; }
		}

		public IDocument Document
		{
			get { return m_document; }
			set { m_document = value; }
		}

		public void SetData()
		{
			// On the first call the operand is set to zero; later calls only refresh the currency
			// format and keep what the user typed.
			if( BoxOperand.NumberFormat == null ) {
				BoxOperand.NumberFormat = Document.Currency();
				BoxOperand.SetDoubleValue( 0.0 );
			}
			else {
				BoxOperand.NumberFormat = Document.Currency();
			}

			// With no frame the grid is left as it was, but Document is still used above, so it
			// must be set before this call.
			if( !string.IsNullOrEmpty( m_frame ) ) {

				ConstantSimulation sim = new ConstantSimulation( SimulationFrame.Frames[m_frame], Document, m_voting );
				IEnumerable<Dispenser> dispenser = sim.Dispenser();

				boxAutoDraw.Checked = m_voting.AutoDraw;

				grid.CancelEdit(); // a refused entry still in its editor (Mono's grid clears under it and loses its cells)
				grid.Rows.Clear();
				grid.Columns.Clear();

				grid.Columns.Add(
					new System.Windows.Forms.DataGridViewTextBoxColumn {
						Name = "name",
						HeaderText = "Name",
						ReadOnly = true,
						Width = 120
					}
				);

				grid.Columns.Add(
					new System.Windows.Forms.DataGridViewTextBoxColumn {
						Name = "info",
						HeaderText = "Simulation",
						ReadOnly = true,
						Width = 200
					}
				);

				// Layout: column 0 is the name, 1 the info text, and the year columns start at 2,
				// so year y sits in column y + 2; Run and grid_CellValidated rely on this offset.
				int years = sim.MaxYears;
				for (int year = 0; year < years; year++) {
					DataGridViewTextBoxColumn cell = new DataGridViewTextBoxColumn();
					// Year index 0 is named "Jahr0" and headed "Jahr 1".
					cell.Name = "Jahr" + year.ToString();
					cell.HeaderText = string.Format( "Jahr {0}", year + 1 );
					cell.ValueType = typeof( double );
					cell.Width = 70;
					cell.ReadOnly = false;
					cell.DefaultCellStyle.Format = "#,##0.##";
					cell.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight;
					grid.Columns.Add( cell );
				}

				foreach( Dispenser d in dispenser ) {
					List<object> data = new List<object>();

					data.Add( d.Name );
					data.Add( d.ShortContent() );

					Vote v;

					// A dispenser with no vote gets a new one of zeros, one per year; an unnamed
					// one is never stored, so edits to its row are not kept.
					if( !m_voting.votes.Contains( d.Name ) ) {
						v = new Vote { Name = d.Name, values = new double[years] };
						if( !string.IsNullOrEmpty( d.Name ) )
							m_voting.votes.Add( v );
					}
					else {
						v = m_voting.votes[d.Name];
						v.PrepareYears( years );
					}

					bool oneConstant = false;

					// A dispenser whose only drawing is constant shows a value for the first year
					// only; the later years stay empty.
					if( d.Drawings.Count() == 1 )
						oneConstant = d.Drawings.First().type == Destiny.DrawingType.Constant;

					for (int year = 0; year < years; year++)
						data.Add( (year == 0 || !oneConstant) ? (object)v.values[year] : null );

					int row = grid.Rows.Add( data.ToArray() );
					if( oneConstant ) {
						System.Windows.Forms.DataGridViewRow dg = grid.Rows[row];
						// Column 3 is the second year, so every cell after the first-year column
						// is greyed and locked; with 3 years, columns 3 and 4 are locked and
						// column 2 stays editable.
						for (int year = 3; year < grid.ColumnCount; year++) {
							System.Windows.Forms.DataGridViewCell cell = dg.Cells[year];
							cell.Style.BackColor = System.Drawing.Color.LightGray;
							cell.ReadOnly = true;
						}
					}
				}

			}
		}

		private void Run()
		{
			ConstantSimulation sim = new ConstantSimulation( SimulationFrame.Frames[m_frame], Document, m_voting );

			double value;

			// The condition is applied only when a position, an operator and a parsable operand
			// are all present; otherwise the run has no condition.
			if( BoxPosition.SelectedValue != null && BoxOperator.SelectedItem != null && BoxOperand.GetDoubleValue(out value) ) {
				LoopCondition lc = new LoopCondition();
				lc.position = (string)BoxPosition.SelectedValue;
				if ( !string.IsNullOrEmpty(lc.position) ) {
					lc.operand = value;
					switch( (string)BoxOperator.SelectedItem ) {
						case "<": lc.coperator = ConditionOperator.LessThan; break;
						case "=": lc.coperator = ConditionOperator.Equals; break;
						case ">": lc.coperator = ConditionOperator.GreaterThan; break;
					}
					sim.condition = lc;
					sim.ConditionYear = 0;
					sim.ConditionAlternative = 0;
				}
			}

			sim.Start();
			// Blocks the UI thread until the simulation signals that it has finished.
			sim.Finished.WaitOne();

			var buffer = sim.LastSimulationBuffer;
			boxJA.Jahre = buffer;
			boxJA.Abortions = sim.Abortions;

			// For each year, reads that year's "_Poll_" item and writes each row's value into
			// column year + 2, finding the dispenser by its row name. First() throws if no
			// dispenser has that name, and buttonUpdate_Click reports the exception.
			if( m_voting.AutoDraw ) {
				for (int year = 0; year < sim.MaxYears; year++) {
					var accIterations = buffer[year].Template
															.AccessorOf<IPoll>("_Poll_")
															;
					var poll = buffer[year].GetItemObject(accIterations);

					for (int row = 0; row < grid.RowCount; row++) {
						string name = (string)grid.Rows[row].Cells[0].Value;
						Int<Dispenser> idx = sim.Dispenser().Where(x => x.Name == name).Select(x => x.Index).First();
						grid.Rows[row].Cells[year + 2].Value = poll[idx];
					}
				}
			}
		}

		private void grid_CellValidated(object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
		{
			// Columns 0 and 1 hold text only. Any failure, such as a null cell, a value that is
			// not a double or a missing vote, is swallowed and leaves the vote unchanged.
			if( e.ColumnIndex > 1 ) {
				try {
					string name = grid.Rows[e.RowIndex].Cells[0].Value.ToString();
					if( !string.IsNullOrEmpty( name ) )
						m_voting.votes[name].values[e.ColumnIndex - 2] = (double)grid.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
				}
				catch( Exception ) {
				}
			}
		}

		private void grid_DataError(object sender, System.Windows.Forms.DataGridViewDataErrorEventArgs e)
		{
			// Refuses the invalid entry, which then stays in the cell's editor; SetData cancels
			// such an edit before clearing the grid.
			e.Cancel = true;
		}

		private void buttonUpdate_Click(object sender, EventArgs e)
		{
			try {
				Run();
			}
			catch (Exception ex) {
				// Any exception from the simulation or from filling the grid goes to the central
				// error handler instead of escaping the click.
				Central.Instance.Get<IErrorHandler>( Sole.ErrorHandler ).ReportError( ex );
			}
		}

		private void boxAutoDraw_CheckedChanged(object sender, EventArgs e)
		{
			// Setting Checked in SetData also raises this event and writes the same value back.
			m_voting.AutoDraw = boxAutoDraw.Checked;
		}

		/// <summary>
		/// Bereinigung aller verwendeten Ressourcen.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null ) {
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Vom Komponenten-Designer generierter Code

		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung -
		/// der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
      this.grid = new System.Windows.Forms.DataGridView();
      this.splitContainer1 = new System.Windows.Forms.SplitContainer();
      this.boxJA = new norlebex.Risiken.FormJahresabschluss();
      this.buttonUpdate = new System.Windows.Forms.Button();
      this.boxAutoDraw = new System.Windows.Forms.CheckBox();
      this.BoxPosition = new System.Windows.Forms.ComboBox();
      this.BoxOperator = new System.Windows.Forms.ComboBox();
      this.BoxOperand = new Evdavik.BaseCtrl.DoubleBox();
      ((System.ComponentModel.ISupportInitialize)(this.grid)).BeginInit();
      ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).BeginInit();
      this.splitContainer1.Panel1.SuspendLayout();
      this.splitContainer1.Panel2.SuspendLayout();
      this.splitContainer1.SuspendLayout();
      this.SuspendLayout();
      // 
      // errorProvider1
      // 
      this.components = new System.ComponentModel.Container();
      this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
      ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
      this.errorProvider1.ContainerControl = this;
      // 
      // grid
      // 
      this.grid.AllowUserToAddRows = false;
      this.grid.AllowUserToDeleteRows = false;
      this.grid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
      this.grid.Dock = System.Windows.Forms.DockStyle.Fill;
      this.grid.Location = new System.Drawing.Point(0, 0);
      this.grid.Name = "grid";
      this.grid.RowHeadersVisible = false;
      this.grid.Size = new System.Drawing.Size(636, 384);
      this.grid.TabIndex = 0;
      this.grid.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.grid_CellValidated); // after the cell holds the typed value (Mono raises CellValidated before it sets it)
      this.grid.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.grid_DataError);
      // 
      // splitContainer1
      // 
      this.splitContainer1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                  | System.Windows.Forms.AnchorStyles.Left)
                  | System.Windows.Forms.AnchorStyles.Right)));
      this.splitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1;
      this.splitContainer1.Location = new System.Drawing.Point(3, 31);
      this.splitContainer1.Name = "splitContainer1";
      this.splitContainer1.Orientation = System.Windows.Forms.Orientation.Horizontal;
      // 
      // splitContainer1.Panel1
      // 
      this.splitContainer1.Panel1.Controls.Add(this.grid);
      // 
      // splitContainer1.Panel2
      // 
      this.splitContainer1.Panel2.Controls.Add(this.boxJA);
      this.splitContainer1.Size = new System.Drawing.Size(636, 478);
      this.splitContainer1.SplitterDistance = 384;
      this.splitContainer1.TabIndex = 1;
      // 
      // boxJA
      // 
      this.boxJA.Dock = System.Windows.Forms.DockStyle.Fill;
      this.boxJA.Location = new System.Drawing.Point(0, 0);
      this.boxJA.Margin = new System.Windows.Forms.Padding(0);
      this.boxJA.Name = "boxJA";
      this.boxJA.Size = new System.Drawing.Size(636, 90);
      this.boxJA.TabIndex = 0;
      // 
      // buttonUpdate
      // 
      this.buttonUpdate.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
      this.buttonUpdate.Location = new System.Drawing.Point(561, 3);
      this.buttonUpdate.Name = "buttonUpdate";
      this.buttonUpdate.Size = new System.Drawing.Size(75, 23);
      this.buttonUpdate.TabIndex = 2;
      this.buttonUpdate.Text = "Aktualisieren";
      this.buttonUpdate.UseVisualStyleBackColor = true;
      this.buttonUpdate.Click += new System.EventHandler(this.buttonUpdate_Click);
      // 
      // boxAutoDraw
      // 
      this.boxAutoDraw.AutoSize = true;
      this.boxAutoDraw.Location = new System.Drawing.Point(20, 8);
      this.boxAutoDraw.Name = "boxAutoDraw";
      this.boxAutoDraw.Size = new System.Drawing.Size(182, 17);
      this.boxAutoDraw.TabIndex = 3;
      this.boxAutoDraw.Text = "Zufallszahlen automatisch ziehen";
      this.boxAutoDraw.UseVisualStyleBackColor = true;
      this.boxAutoDraw.CheckedChanged += new System.EventHandler(this.boxAutoDraw_CheckedChanged);
      // 
      // BoxPosition
      // 
      this.BoxPosition.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.BoxPosition.FormattingEnabled = true;
      this.BoxPosition.Location = new System.Drawing.Point(219, 4);
      this.BoxPosition.Name = "BoxPosition";
      this.BoxPosition.Size = new System.Drawing.Size(159, 21);
      this.BoxPosition.TabIndex = 4;
      // 
      // BoxOperator
      // 
      this.BoxOperator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
      this.BoxOperator.FormattingEnabled = true;
      this.BoxOperator.Location = new System.Drawing.Point(385, 4);
      this.BoxOperator.Name = "BoxOperator";
      this.BoxOperator.Size = new System.Drawing.Size(54, 21);
      this.BoxOperator.TabIndex = 5;
      // 
      // BoxOperand
      // 
      this.BoxOperand.EmptyStringValue = double.NaN;
      this.BoxOperand.ErrorProvider = this.errorProvider1;
      this.BoxOperand.Location = new System.Drawing.Point(446, 5);
      this.BoxOperand.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
      this.BoxOperand.MaxExclusive = false;
      this.BoxOperand.MinExclusive = false;
      this.BoxOperand.Name = "BoxOperand";
      this.BoxOperand.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
      this.BoxOperand.Size = new System.Drawing.Size(100, 20);
      this.BoxOperand.TabIndex = 6;
      // 
      // DispenserControl
      // 
      this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.BoxOperand);
      this.Controls.Add(this.BoxOperator);
      this.Controls.Add(this.BoxPosition);
      this.Controls.Add(this.boxAutoDraw);
      this.Controls.Add(this.buttonUpdate);
      this.Controls.Add(this.splitContainer1);
      this.Name = "DispenserControl";
      this.Size = new System.Drawing.Size(639, 509);
      ((System.ComponentModel.ISupportInitialize)(this.grid)).EndInit();
      this.splitContainer1.Panel1.ResumeLayout(false);
      this.splitContainer1.Panel2.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.splitContainer1)).EndInit();
      this.splitContainer1.ResumeLayout(false);
      ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
      this.ResumeLayout(false);
      this.PerformLayout();

		}
		#endregion
	}
}
