using System;
using System.Windows.Forms;
using System.ComponentModel;

using Evdavik.Inventory;

namespace norlebex.Assets
{
	public class FormInventar : System.Windows.Forms.UserControl
	{
		private DataGridView dataGridView1;
		private BindingSource m_binding;
		private IArticleCreator m_creator;
		private Inventar m_inventar;
		private DataGridViewTextBoxColumn Label;
		private System.Windows.Forms.RadioButton BetaRelation;
		private System.Windows.Forms.RadioButton MarktRelation;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.RadioButton radioButton3;
		private System.Windows.Forms.RadioButton radioButton4;
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		private string m_group;
		private bool m_set;
		private readonly System.Collections.Generic.List<Article> m_added = new System.Collections.Generic.List<Article>(); // the new rows' articles since the page was shown

		public FormInventar()
		{
			InitializeComponent();
			m_binding = new BindingSource();
			// Binding to the Article type lets the grid know its columns before any list is
			// assigned.
			m_binding.DataSource = typeof(Article);
			m_binding.AddingNew+=new AddingNewEventHandler(m_inventar_AddingNew);
			// Only the Label column is shown; no columns are generated from Article's other
			// properties.
			dataGridView1.AutoGenerateColumns=false;
			dataGridView1.DataSource=m_binding;
			// A typed name ends the adding of the new row's article (Mono's grid, moving on to its next new row,
			// cancels an article still being added).
			dataGridView1.CellEndEdit += (s, e) => m_binding.EndEdit();
		}

		/// <summary>
		/// Ends the new row when the page is left: a typed name stays an article, the articles of new rows left
		/// without a name are dropped. The grid is unbound meanwhile (Mono's bound grid adds an article whenever its
		/// current cell lands on the last row) and bound again when the page shows its inventory.
		/// </summary>
		public void EndNew()
		{
			dataGridView1.EndEdit();
			m_binding.EndEdit();
			dataGridView1.DataSource = null;
			foreach (var a in m_added.FindAll(a => string.IsNullOrEmpty(a.Label)))
				m_inventar.List.Remove(a);
			m_added.Clear();
		}

		/// <summary>
		/// The grid adds one new row's article at a time: Mono's grid, while it adds the item of the row the user
		/// entered, takes the added row for its new row and would add a second one. Esc while a name is typed into the
		/// new row leaves its article without a name (dropped when the page is left): Mono's grid, cancelling that
		/// article where it is its only row, loses its current cell.
		/// </summary>
		class InventarGrid : DataGridView
		{
			bool m_adding;
			protected override void OnUserAddedRow(DataGridViewRowEventArgs e)
			{
				if (m_adding) return;
				m_adding = true;
				try { base.OnUserAddedRow(e); }
				finally { m_adding = false; }
			}

			protected override bool ProcessDataGridViewKey(KeyEventArgs e)
			{
				if (e.KeyCode == Keys.Escape && IsCurrentCellInEditMode && CurrentCell.RowIndex == NewRowIndex)
				{
					EditingControl.Text = "";
					EndEdit();
					return true;
				}
				return base.ProcessDataGridViewKey(e);
			}
		}

		public string Group
		{
			get { return m_group; }
			set
			{
				if(value == null)
				{
					throw new ArgumentNullException("FormInventar.Group");
				}
				m_group = value;
			}
		}

		public Inventar Inventar
		{
			get
			{
				return m_inventar;
			}
			set
			{
				if(value == null)
				{
					throw new ArgumentNullException("FormInventar.Inventar");
				}
				m_inventar = value;
				// Setting Checked raises CheckedChanged, so m_set stays true while the buttons are
				// synced and the handlers do not write UseBeta back. The cast throws unless the
				// value is an AssetInventar.
				m_set = true;
				MarktRelation.Checked = !((AssetInventar)m_inventar).UseBeta;
				BetaRelation.Checked = ((AssetInventar)m_inventar).UseBeta;
				m_set = false;
				m_binding.DataSource = m_inventar.List;
				dataGridView1.DataSource = m_binding;
			}
		}

		public IArticleCreator Creator
		{
			get { return m_creator; }
			set
			{
				if(value == null)
				{
					throw new ArgumentNullException("FormInventar.Creator");
				}
				m_creator = value;
				// Without MitUmschichtung neither relation choice is shown.
				MarktRelation.Visible = value.MitUmschichtung;
				BetaRelation.Visible = value.MitUmschichtung;
			}
		}

		private void m_inventar_AddingNew(object sender, AddingNewEventArgs e)
		{
			// Creator must be assigned before the grid adds a row, since every new row comes from
			// this factory.
			e.NewObject = m_creator.CreateArticle();
			m_added.Add((Article)e.NewObject);
		}

		private void Marktrelation_CheckedChanged(object sender, System.EventArgs e)
		{
			if(!m_set)
			{
				((AssetInventar)m_inventar).UseBeta =
					! MarktRelation.Checked;
			}
		}

		private void BetaRelation_CheckedChanged(object sender, System.EventArgs e)
		{
			if(!m_set)
			{
				((AssetInventar)m_inventar).UseBeta =
					BetaRelation.Checked;
			}
		}

		/// <summary> 
		/// Clean up any resources being used.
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

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			dataGridView1 = new InventarGrid();
			Label = new System.Windows.Forms.DataGridViewTextBoxColumn();
			BetaRelation = new System.Windows.Forms.RadioButton();
			MarktRelation = new System.Windows.Forms.RadioButton();
			panel1 = new System.Windows.Forms.Panel();
			radioButton3 = new System.Windows.Forms.RadioButton();
			radioButton4 = new System.Windows.Forms.RadioButton();
			((System.ComponentModel.ISupportInitialize)(dataGridView1)).BeginInit();
			panel1.SuspendLayout();
			SuspendLayout();
			// 
			// dataGridView1
			// 
			dataGridView1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			dataGridView1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
			dataGridView1.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] { Label });
			dataGridView1.Location = new System.Drawing.Point(3, 146);
			dataGridView1.Name = "dataGridView1";
			dataGridView1.Size = new System.Drawing.Size(380, 142);
			dataGridView1.TabIndex = 0;
			// 
			// Label
			// 
			Label.DataPropertyName = "Label";
			Label.HeaderText = "Label";
			Label.Name = "Label";
			// 
			// BetaRelation
			// 
			BetaRelation.AutoSize = true;
			BetaRelation.Location = new System.Drawing.Point(56, 54);
			BetaRelation.Name = "BetaRelation";
			BetaRelation.Size = new System.Drawing.Size(274, 17);
			BetaRelation.TabIndex = 21;
			BetaRelation.Text = "Bei Kauf/Verkauf Verhältnisse gemäß Beta benutzen";
			BetaRelation.UseVisualStyleBackColor = true;
			BetaRelation.CheckedChanged += new System.EventHandler(this.Marktrelation_CheckedChanged);
			// 
			// MarktRelation
			// 
			MarktRelation.AutoSize = true;
			MarktRelation.Checked = true;
			MarktRelation.Location = new System.Drawing.Point(56, 31);
			MarktRelation.Name = "MarktRelation";
			MarktRelation.Size = new System.Drawing.Size(314, 17);
			MarktRelation.TabIndex = 20;
			MarktRelation.TabStop = true;
			MarktRelation.Text = "Bei Kauf/Verkauf Verhältnisse zw. Positionen konstant halten";
			MarktRelation.UseVisualStyleBackColor = true;
			MarktRelation.CheckedChanged += new System.EventHandler(this.BetaRelation_CheckedChanged);
			// 
			// panel1
			// 
			panel1.Controls.Add(radioButton3);
			panel1.Controls.Add(radioButton4);
			panel1.Location = new System.Drawing.Point(17, 77);
			panel1.Name = "panel1";
			panel1.Size = new System.Drawing.Size(353, 63);
			panel1.TabIndex = 22;
			panel1.Visible = false;
			// 
			// radioButton3
			// 
			radioButton3.AutoSize = true;
			radioButton3.Location = new System.Drawing.Point(25, 33);
			radioButton3.Name = "radioButton3";
			radioButton3.Size = new System.Drawing.Size(142, 17);
			radioButton3.TabIndex = 24;
			radioButton3.Text = "2 Neubewertungskonten";
			radioButton3.UseVisualStyleBackColor = true;
			// 
			// radioButton4
			// 
			radioButton4.AutoSize = true;
			radioButton4.Checked = true;
			radioButton4.Location = new System.Drawing.Point(25, 10);
			radioButton4.Name = "radioButton4";
			radioButton4.Size = new System.Drawing.Size(136, 17);
			radioButton4.TabIndex = 23;
			radioButton4.TabStop = true;
			radioButton4.Text = "1 Neubewertungskonto";
			radioButton4.UseVisualStyleBackColor = true;
			// 
			// FormInventar
			// 
			AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			Controls.Add(panel1);
			Controls.Add(BetaRelation);
			Controls.Add(MarktRelation);
			Controls.Add(dataGridView1);
			Name = "FormInventar";
			Size = new System.Drawing.Size(386, 291);
			((System.ComponentModel.ISupportInitialize)(dataGridView1)).EndInit();
			panel1.ResumeLayout(false);
			panel1.PerformLayout();
			ResumeLayout(false);
			PerformLayout();
		}
		#endregion
	}
}
