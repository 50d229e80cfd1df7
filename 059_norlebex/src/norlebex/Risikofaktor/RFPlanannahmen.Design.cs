/*
 * Shows plan assumptions as an editable grid of numbers, with one row per time-series definition
 * and one column per plan year, after a frozen read-only label column. SetData must run before any
 * edit, because it fills m_definitions, m_columns and m_planannahmen, which the edit handlers
 * index into. It also seeds matrix entries that are still missing from each year's data. Typed
 * text becomes a double in CellParsing, and when editing ends the value is written straight into
 * the matrix passed to SetData.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using Evdavik;
using Evdavik.Services;
using Evdavik.Basics;
using Evdavik.Matrix;
using Evdavik.Properties;
using Evdavik.TimeSeries;
using teldarel.data;

namespace norlebex.Risikofaktor
{
	public partial class RFPlanannahmen : UserControl, ICultureChanged
	{
		/// <summary>
		/// Plan-year columns in grid order; grid column c maps to m_columns[c - 1] because column 0
		/// holds the row labels.
		/// </summary>
		readonly List<Column> m_columns;
		/// <summary>
		/// Grid row r maps to m_definitions[r].
		/// </summary>
		ITSDef[] m_definitions;
		SparseMatrix m_planannahmen;
		public System.Windows.Forms.GroupBox Korrelationsbox;System.Windows.Forms.DataGridView dataGridView1;
		 internal System.Windows.Forms.Label Help1;
		public class Column
		{
			public string id;
			public string label;
		}

		public RFPlanannahmen()
		{
			InitializeComponent();
			ResourceCulture.Handle(this);
			m_columns = new List<RFPlanannahmen.Column>();
			dataGridView1.DataError += new DataGridViewDataErrorEventHandler(dataGridView1_DataError);
			dataGridView1.CellParsing += new DataGridViewCellParsingEventHandler(dataGridView1_CellParsing);
		}

		private void dataGridView1_CellParsing(object sender, DataGridViewCellParsingEventArgs e)
		{
			if (e.ColumnIndex > 0 && !dataGridView1.IsDisposed )
			{
			    double value;
			    // Parses with the current culture; if the text is not a number, the cell's
			    // previous value is put back, so invalid input simply reverts.
			    if (Double.TryParse(e.Value.ToString(), out value))
			        e.Value = value;
                else
			        e.Value = dataGridView1.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;
			    e.ParsingApplied = true;
			}
		}

		private void dataGridView1_DataError(object sender, DataGridViewDataErrorEventArgs e)
		{
			// Handling this event stops the grid's default error dialog; only parsing errors have
			// Cancel cleared, and other contexts keep their default.
			if ((e.Context & DataGridViewDataErrorContexts.Parsing) != 0)
				e.Cancel = false;
		}
		
		public void OnCultureChanged()
		{
		    Central.Instance.Translator();
		}

		private void dataGridView1_CellValidated(object sender, DataGridViewCellEventArgs e)
		{
			try
			{
				if (e.ColumnIndex > 0 && !dataGridView1.IsDisposed && !dataGridView1.Rows[e.RowIndex].Cells[ e.ColumnIndex].ReadOnly)
				{
				    var value = (double) dataGridView1.Rows[e.RowIndex].Cells[ e.ColumnIndex].Value;
					// For example, an edit in grid row 2, column 3 writes
					// m_planannahmen[m_columns[2].id, m_definitions[2].ID]. If the cell value is
					// not a double, the cast throws and the exception is reported through the
					// error handler instead of leaving the event.
					m_planannahmen[m_columns[e.ColumnIndex - 1].id, m_definitions[e.RowIndex].ID] = value;
				}
			}
			catch (Exception ex)
			{
				Central.Instance.ErrorHandler().ReportError(ex);
			}
		}
		
		public void SetData(Jahresabschluesse planjahre, SparseMatrix Planannahmen)
		{
		    m_definitions = Evdavik.TimeSeries.TSSetup.Definitions.All.ToArray();
		    
            // Cleared first so that repeated calls rebuild the columns rather than append to them.
            m_columns.Clear();
			// The id uses the invariant culture so matrix keys stay the same under any UI culture,
			// while the header label uses the current culture's short date.
			m_columns.AddRange(
			    planjahre.ItemArray.Select(x => new Column
			        {
			            id = x.Stichtag.ToString(DateTimeFormatInfo.InvariantInfo),
			            label = x.Stichtag.ToShortDateString()
			        })
			);
			dataGridView1.Columns.Clear();
			dataGridView1.Rows.Clear();
			DataGridViewTextBoxColumn col = new DataGridViewTextBoxColumn();
			col.Frozen = true;
			col.AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells;
			col.SortMode = DataGridViewColumnSortMode.NotSortable;
            dataGridView1.Columns.Add(col);
            Planannahmen.DefaultValue = 1;
			m_planannahmen = Planannahmen;
			for (int i = 0; i < m_columns.Count; i++)
			{
				col = new DataGridViewTextBoxColumn();
				col.HeaderText = m_columns[i].label;
				col.SortMode = DataGridViewColumnSortMode.NotSortable;
				dataGridView1.Columns.Add(col);
			}
			for (int i = 0; i < m_definitions.Length; i++)
			{
				string rowId = m_definitions[i].ID;
                DataGridViewRow row = new DataGridViewRow();
                DataGridViewTextBoxCell cell = new DataGridViewTextBoxCell();
                cell.Value = m_definitions[i].label;
                cell.Style.BackColor = Color.LightGray;
                row.Cells.Add(cell);
			    cell.ReadOnly = true;
                for (int j = 0; j < m_columns.Count; j++)
			    {
			        // Missing entries are seeded from the year's template property named "Plan_"
			        // plus the row ID, or else from a user-defined element of that name parsed
			        // with the invariant culture. For example, row ID X looks up Plan_X. If
			        // neither is found, the entry stays absent.
			        if (!m_planannahmen.HasElement(m_columns[j].id, rowId))
			        {
                        var oldname = "Plan_" + rowId;
			            PropertyValueTemplate template = planjahre[j].Template.GetTemplate(oldname);
			            if (template != null)
			                m_planannahmen[m_columns[j].id, rowId] = planjahre[j][template.GetAccessor<double>()];
			            else
			            {
			                var userdefined = planjahre[j].otherElements.FirstOrDefault(x => x.Name == oldname);
			                double userdefinedvalue;
			                if (userdefined != null
			                    && Double.TryParse(userdefined.Value, NumberStyles.Any, NumberFormatInfo.InvariantInfo, 
			                        out userdefinedvalue))
			                {
			                    m_planannahmen[m_columns[j].id, rowId] = userdefinedvalue;
			                }
			            }
			        }

                    cell = new DataGridViewTextBoxCell();
                    // A double value type matches what CellParsing stores, which the cast in
                    // dataGridView1_CellValidated relies on.
                    cell.ValueType = typeof(double);
                    cell.Value = m_planannahmen[m_columns[j].id, rowId];
                    cell.Style.Alignment = DataGridViewContentAlignment.MiddleRight;
                    row.Cells.Add(cell);
				}
				dataGridView1.Rows.Add(row);
			}
			ResumeLayout();
		}
	}
}
