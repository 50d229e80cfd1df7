/*
 * Edits a species' list of zoom steps in a grid that shows each step's MinZoom as a percentage.
 * SetSpecies loads the steps into a one-column DataTable bound to the grid. Grid events write
 * changes back: an added row creates a derived style and appends a step, a validated row stores
 * its percent divided by 100, and a deleted row removes the step at its index. Table row i and
 * zoom style i are kept in the same order. The handlers use the species and template that
 * SetSpecies supplied.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

using Evdavik.Basics;
using Evdavik.Styles;
using Evdavik.StyleEditor;

namespace Evdavik.Graph
{
	public class ZoomStepControl : UserControl, ICultureChanged
	{
		#region Variablen
		/// <summary>
		/// Holds one float column "Zoom" with percentages, where row i mirrors zoom style i of
		/// m_species.
		/// </summary>
		protected DataTable m_data;
		private   GraphSpecies m_species;
		private   ShapeTemplate m_template;
		#endregion

		#region Komponenten-Designer-Variablen
		/// <summary> 
		/// Erforderliche Designervariable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		#endregion

		#region private Komponenten
		private System.Windows.Forms.DataGridView ZoomListView;
		private System.Windows.Forms.DataGridViewTextBoxColumn Zoom;
		private System.Data.DataSet dataSet1;
		private System.Windows.Forms.Label labelZoomComment;
		#endregion

		/// <summary>
		/// Replaces the shown rows with the steps of the given species; a null species or one with
		/// no steps leaves the table empty.
		/// </summary>
		public void SetSpecies(GraphSpecies specie, ShapeTemplate template)
		{
			m_species = specie;
			m_template = template;
			// New rows are offered only with a species present, because the add handler writes
			// into it.
			ZoomListView.AllowUserToAddRows = m_species != null;

			if (m_species == null)
			{
				m_data.Clear();
				return;
			}

			if (m_species.ZoomStyleCount == 0)
			{
				m_data.Clear();
				return;
			}

			m_data.Clear();
			for(int i = 0; i < m_species.ZoomStyleCount; ++i)
			{
				DataRow row = m_data.NewRow();
				// Steps are stored as factors and shown as percent, so a MinZoom of 0.25 appears
				// as 25.
				row["Zoom"] = m_species.GetZoomStyle(i).MinZoom * 100;
				m_data.Rows.Add(row);
			}
		}

		#region Konstruktoren
		public  ZoomStepControl()
		{
			InitializeComponent();

			m_data = new DataTable();
			m_data.Columns.Add(
				new System.Data.DataColumn("Zoom", typeof(float)));
			ZoomListView.DataSource = m_data;
			// Hooked after binding so that removals in the bound view reach
			// DefaultView_ListChanged.
			m_data.DefaultView.ListChanged += new ListChangedEventHandler(DefaultView_ListChanged);

			ResourceCulture.Handle(this);
		}
		
		#endregion

		#region ICultureChanged-Implementierung
		public void OnCultureChanged()
		{
			// The header text is set on the Zoom field and on column 0, which is the same single
			// column here.
			labelZoomComment.Text
				= Central.Instance.Get<ILocalizeString>(Sole.Translator)["Zoom.Comment"];
			Zoom.HeaderText
				= Central.Instance.Get<ILocalizeString>(Sole.Translator)["Zoom.Header"];
			ZoomListView.Columns[0].HeaderText
				= Central.Instance.Get<ILocalizeString>(Sole.Translator)["Zoom.Header"];
		}
		#endregion

		#region Eventhandler
		private void ZoomListView_UserAddedRow(object sender, System.Windows.Forms.DataGridViewRowEventArgs e)
		{
			VisualStyles style = new VisualStyles();
			int sty = 0;
			// Picks the first unused class name "<species>_<n>": if "_1" is taken, the loop tries
			// "_2", and so on.
			do
			{
				style.ClassName = string.Format("{0}_{1}", m_species.Name, ++sty);
			} while (m_template.styles.Contains(style.ClassName));
			// The new style derives from the species' fallback style, and the new step starts at
			// MinZoom 0.
			m_template.styles.AddDerivedClass(style, m_template.styles[m_species.FallBackStyle]);

			ZoomStyle item = new ZoomStyle();
			item.MinZoom = 0;
			item.Style   = style.ClassName;
			m_species.AddZoomStyle(item);
		}

		private void DefaultView_ListChanged(object sender, ListChangedEventArgs e)
		{
			// A new row the user cancels never reaches the table; the step UserAddedRow made for it
			// goes with it. A deleted row's step is already gone in UserDeletingRow.
			if (e.ListChangedType == ListChangedType.ItemDeleted && m_data.Rows.Count < m_species.ZoomStyleCount)
				m_species.RemoveZoomStyle(m_data.Rows.Count, 1);
		}

		private void ZoomListView_UserDeletedRow(object sender, System.Windows.Forms.DataGridViewRowEventArgs e)
		{
		}

		private void ZoomListView_CellEndEdit(object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
		{
		}

		

		private void ZoomListView_RowValidated(object sender, System.Windows.Forms.DataGridViewCellEventArgs e)
		{
			// The row index can point at the grid's new-row placeholder, which has no table row,
			// so only existing rows are copied back.
			if (m_data.Rows.Count > e.RowIndex)
			{
				object value = m_data.Rows[e.RowIndex]["Zoom"];
				// An empty cell holds DBNull rather than a float and leaves the step unchanged.
				if (value is float)
				{
					float zoom = (float)value;
					// An entry of 150 becomes a MinZoom of 1.5.
					m_species.GetZoomStyle(e.RowIndex).MinZoom = zoom / 100;
				}
			}
		}

		private void ZoomListView_UserDeletingRow(object sender, System.Windows.Forms.DataGridViewRowCancelEventArgs e)
		{
			// Removes the matching step before the grid drops the row, so that later indices stay
			// aligned; the placeholder row has no step to remove.
			if (m_data.Rows.Count > e.Row.Index)
			{
				m_species.RemoveZoomStyle(e.Row.Index, 1);
			}
		}
		#endregion


		#region Vom Komponenten-Designer generierter Code

		/// <summary> 
		/// Verwendete Ressourcen bereinigen.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Vom Komponenten-Designer generierter Code
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
			System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
			this.ZoomListView = new System.Windows.Forms.DataGridView();
			this.Zoom = new System.Windows.Forms.DataGridViewTextBoxColumn();
			this.dataSet1 = new System.Data.DataSet();
			this.labelZoomComment = new System.Windows.Forms.Label();
			((System.ComponentModel.ISupportInitialize)(this.ZoomListView)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.dataSet1)).BeginInit();
			this.SuspendLayout();
			this.ZoomListView.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			this.ZoomListView.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.Zoom});
			this.ZoomListView.Location = new System.Drawing.Point(16, 47);
			this.ZoomListView.Name = "ZoomListView";
			this.ZoomListView.Size = new System.Drawing.Size(241, 105);
			this.ZoomListView.TabIndex = 1;
			this.ZoomListView.UserDeletingRow += new System.Windows.Forms.DataGridViewRowCancelEventHandler(this.ZoomListView_UserDeletingRow);
			this.ZoomListView.UserAddedRow += new System.Windows.Forms.DataGridViewRowEventHandler(this.ZoomListView_UserAddedRow);
			this.ZoomListView.UserDeletedRow += new System.Windows.Forms.DataGridViewRowEventHandler(this.ZoomListView_UserDeletedRow);
			this.ZoomListView.CellEndEdit += new System.Windows.Forms.DataGridViewCellEventHandler(this.ZoomListView_CellEndEdit);
			this.ZoomListView.RowValidated += new System.Windows.Forms.DataGridViewCellEventHandler(this.ZoomListView_RowValidated);
			// 
			// Zoom
			// 
			this.Zoom.DataPropertyName = "Zoom";
			dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight;
			dataGridViewCellStyle1.Format = "N2";
			dataGridViewCellStyle1.NullValue = null;
			this.Zoom.DefaultCellStyle = dataGridViewCellStyle1;
			this.Zoom.HeaderText = "Für Zoom >= %";
			this.Zoom.MaxInputLength = 10;
			this.Zoom.Name = "Zoom";
			this.Zoom.Width = 110;
			// 
			// dataSet1
			// 
			this.dataSet1.DataSetName = "NewDataSet";
			// 
			// labelZoomComment
			// 
			this.labelZoomComment.Location = new System.Drawing.Point(16, 4);
			this.labelZoomComment.Name = "labelZoomComment";
			this.labelZoomComment.Size = new System.Drawing.Size(252, 40);
			this.labelZoomComment.TabIndex = 2;
			this.labelZoomComment.Text = "Lassen Sie diese Seite LEER, wenn Sie keine unterschiedlichen Stile für verschiede" +
    "ne Zoom-Grade einrichten möchten";
			// 
			// ZoomStepControl
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.labelZoomComment);
			this.Controls.Add(this.ZoomListView);
			this.Name = "ZoomStepControl";
			this.Size = new System.Drawing.Size(271, 161);
			((System.ComponentModel.ISupportInitialize)(this.ZoomListView)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.dataSet1)).EndInit();
			this.ResumeLayout(false);

		}
		#endregion

		#endregion
	}
}
