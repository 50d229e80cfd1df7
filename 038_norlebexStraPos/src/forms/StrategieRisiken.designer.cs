using System;
using System.Drawing;


namespace norlebex.StraPos.forms
{
public class StrategieRisiken : Evdavik.BaseCtrl.BaseControl
{
	private System.ComponentModel.IContainer components;
	private Evdavik.Elements.Table.HeadedTable Table;
	private Evdavik.Elements.Table.TableTools toolbar;

	protected override void Dispose(bool disposing)
	{
		if (disposing && components != null)
		{
			components.Dispose();
		}
		base.Dispose(disposing);
	}
	private readonly Evdavik.Elements.Table.FullTableMatrix matrix;
	private readonly System.Collections.Generic.List<Risiko> risiken;
	internal readonly ColoredTabControl CTab;

	[System.Diagnostics.DebuggerStepThrough()]
	private void InitializeComponent()
	{
		this.Table = new Evdavik.Elements.Table.HeadedTable();
		this.toolbar = new Evdavik.Elements.Table.TableTools();
		this.SuspendLayout();
		// 
		// Table
		// 
		this.Table.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right);
		this.Table.AutoScroll = true;
		this.Table.Location = new System.Drawing.Point(57, 45);
		this.Table.matrix = null;
		this.Table.Name = "Table";
		this.Table.Size = new System.Drawing.Size(580, 168);
		this.Table.TabIndex = 22;
		this.Table.title = "";
		// 
		// toolbar
		// 
		this.toolbar.ButtonSize = new System.Drawing.Size(22, 22);
		this.toolbar.Cursor = System.Windows.Forms.Cursors.IBeam;
		this.toolbar.Dock = System.Windows.Forms.DockStyle.None;
		this.toolbar.DropDownArrows = true;
		this.toolbar.Location = new System.Drawing.Point(12, 45);
		this.toolbar.Name = "toolbar";
		this.toolbar.ShowToolTips = true;
		this.toolbar.Size = new System.Drawing.Size(29, 171);
		this.toolbar.TabIndex = 30;
		this.toolbar.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolbar_ButtonClick);
		// 
		// StrategieRisiken
		// 
		this.AutoScrollMinSize = new System.Drawing.Size(200, 220);
		this.Controls.AddRange(new System.Windows.Forms.Control[] {
									this.toolbar,
									this.Table});
		this.Name = "StrategieRisiken";
		this.Size = new System.Drawing.Size(650, 220);
		this.ResumeLayout(false);

	}

	public StrategieRisiken(string[] tabitems, int cursel)
	{
		//This call is required by the Windows Form Designer.
		InitializeComponent();

		CTab = new ColoredTabControl(tabitems, cursel);
		CTab.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left);
		CTab.Location = new System.Drawing.Point(16, 4);
		CTab.Name = "CTab";
		CTab.TabIndex = 0;
		Controls.Add(CTab);

		risiken = new System.Collections.Generic.List<Risiko>();

		Type[] coltypes = new Type[] { typeof(string), typeof(int), typeof(float), typeof(float),
			 typeof(float), typeof(float), typeof(float), typeof(float), typeof(float),
				typeof(string) };
		Evdavik.ILocalizeString loc = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
		matrix = new Evdavik.Elements.Table.FullTableMatrix(25, coltypes);
		matrix.Column[0].name = loc["SPos.Risk.Risiko"];
		matrix.Column[0].width = 100f;
		matrix.Column[1].name = loc["SPos.Risk.Relevanz"];
		matrix.Column[1].width = 120f;
		matrix.Column[2].name = loc["SPos.Risk.Wkt"];
		matrix.Column[2].width = 100f;
		matrix.Column[3].name = loc["SPos.Risk.WorstCase"];
		matrix.Column[3].width = 100f;
		matrix.Column[4].name = loc["SPos.Risk.Planwert"];
		matrix.Column[4].width = 70f;
		matrix.Column[5].name = loc["SPos.Risk.Istwert"];
		matrix.Column[5].width = 60f;
		matrix.Column[6].name = loc["SPos.Risk.Lage"];
		matrix.Column[6].width = 80f;
        matrix.Column[7].name = loc["SPos.Risk.Sensitivitaet"];
        matrix.Column[7].width = 80f;
		matrix.Column[8].name = loc["SPos.Risk.Delta"];
		matrix.Column[8].width = 80f;
		matrix.Column[9].name = loc["SPos.Risk.Bemerkungen"];
		matrix.Column[9].width = 150f;
		matrix.ColumnEditor[1] = new Evdavik.Elements.Table.DropDownEditor(new string[] {
			"(1)"+loc["SPos.Relevanz.1"], "(2)"+loc["SPos.Relevanz.2"], "(3)"+loc["SPos.Relevanz.3"], 
			"(4)"+loc["SPos.Relevanz.4"], "(5)"+loc["SPos.Relevanz.5"] }, new object[] { 1, 2, 3, 4, 5 }, 0);

		Table.matrix = matrix;
		Table.RowHeader.Width = 0;
		
		DisableDemo(this);
		CTab.Enabled = true;

		// config total
		int row = matrix.Rows-1;
		for (int col=0; col < matrix.Columns; col++)
		{
			matrix[row, col].TopFrame = System.Drawing.Pens.Black;
			matrix[row, col].ReadOnly = true;
		}
		matrix[row, 0].Value = loc["SPos.Gesamtrisiko"];

		matrix.CellChanged += new Evdavik.Elements.Table.BaseTableMatrix.CellChangedHandler(OnCellChanged);
		Table.table.FocusChanged += new Evdavik.Elements.Table.TableView.FocusChangedHandler(FocusChanged);
	}
	
	StrategieDimension str;
	int lockcount = 0;
	
	private void Lockupdate()
	{
		++lockcount;
	}
	
	private void Unlockupdate()
	{
		--lockcount;
	}
	
	private bool DeleteLine(int line)
	{
		if (Evdavik.Aggr.GeneralOptions.CurrentInstance.confirmdelete
			&& Evdavik.Services._CentralServices.Console(Evdavik.Central.Instance)
			.Question("MsgBox.DeletRisk", Evdavik.ConsoleResult.No, Evdavik.ConsoleCategory.Normal) != Evdavik.ConsoleResult.Yes)
			return false;
		
		matrix.DeleteLine(line);
		return true;
	}
	
	private void FocusChanged(Evdavik.Elements.Table.TableView.FocusDirection direction, System.Drawing.Point focus)
	{
		this.UpdateToolbar(focus);
	}
	
	protected void FormatRow(int line)
	{
		matrix[line, 6].ReadOnly = true;
		matrix[line, 6].FormatString = teldarel.common.currency.percentonedigit;
		matrix[line, 2].FormatString = teldarel.common.currency.percentnodigit;
		matrix[line, 8].ReadOnly = true;
	}
	
	public void GetData(Risikoinventar ri)
	{
		Table.EndEdit(false);
		System.Collections.Generic.List<Risiko> list = new System.Collections.Generic.List<Risiko>();
		for(int i=0,rows=Table.matrix.Rows-1; i<rows; ++i)
		{
			Risiko r = risiken[i];
			r.Bezeichnung = (string)matrix[i, 0].Value;
			r.relevanz = (int)matrix[i, 1].Value;
			r.eintritt = (float)matrix[i, 2].Value;
			r.worstcase = (float)matrix[i, 3].Value;
			r.PlanWert = (float)matrix[i, 4].Value;
			r.IstWert = (float)matrix[i, 5].Value;
			r.Sensitivitaet = (float)matrix[i, 7].Value;
			r.Bemerkung = (string)matrix[i, 9].Value;
			list.Add(r);
		}
		// copy back
		ri.list = list;
	}
	
	public void SetData(Risikoinventar ri, StrategieDimension str)
	{
		this.str = str;
		CTab.Data = str;
		
		risiken.Clear();
		int n = ri.list.Count;
		matrix.Reinitialize(n+1, false);

		try
		{
		Lockupdate();
		for(int i=0; i<n; i++)
		{
			FormatRow(i);
			Risiko r = ri.list[i];
			risiken.Add(r);
			matrix[i, 0].Value = r.Bezeichnung;
			matrix[i, 1].Value = r.relevanz;
			matrix[i, 2].Value = r.eintritt;
			matrix[i, 3].Value = r.worstcase;
			matrix[i, 4].Value = r.PlanWert;
			matrix[i, 5].Value = r.IstWert;
			matrix[i, 7].Value = r.Sensitivitaet;
            matrix[i, 8].Value = r.Delta;
			matrix[i, 9].Value = r.Bemerkung;
			// update
			this.UpdateRow(i);
		}
		this.UpdateSum();
		}
		finally
		{
		Unlockupdate();
		}
	}
	
	protected void OnCellChanged(Evdavik.Elements.Table.BaseTableMatrix.CellChangedArgs e)
	{
		if (lockcount== 0 && e.row < matrix.Rows-1)
		{
			if (e.column >= 3 & e.column <= 5 | e.column == 7)
		{
			this.UpdateRow(e.row);
				this.UpdateSum();
			}
			else if (e.column == 1)
		{
				this.UpdateSum();
			}
		}
	}
	
	private void toolbar_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
	{
		Point src;
		Evdavik.Elements.Table.FullTableMatrix tab = (Evdavik.Elements.Table.FullTableMatrix)Table.matrix;
		string tag = e.Button.Tag?.ToString();
		switch(tag) {
		case "AddLine":
			tab.InsertLine(tab.Rows-1);
			risiken.Insert(tab.Rows-2, new Risiko());
			FormatRow(tab.Rows-2);
			matrix[tab.Rows-2, 7].Value = 1;// set default immanent sensitivity to 1.0
			break;
		case "DeleteLine":
			src = Table.table.CellFocus;
			if (DeleteLine(src.Y))
				risiken.RemoveAt(Table.table.CellFocus.Y);
			break;
		case "InsertAfter":
			src = Table.table.CellFocus;
			tab.InsertLine(src.Y+1);
			src = Table.table.CellFocus;
			FormatRow(src.Y+1);
			risiken.Insert(Table.table.CellFocus.Y+1, new Risiko());
			matrix[Table.table.CellFocus.Y+1, 7].Value = 1;
			break;
		case "InsertBefore":
			src = Table.table.CellFocus;
			tab.InsertLine(src.Y);
			src = Table.table.CellFocus;
			FormatRow(src.Y);
			risiken.Insert(Table.table.CellFocus.Y, new Risiko());
			matrix[Table.table.CellFocus.Y, 7].Value = 1;
			break;
		case "MoveUp":
			tab.SwapLineData(Table.table.CellFocus.Y, Table.table.CellFocus.Y-1);
			risiken.Insert(Table.table.CellFocus.Y-1, risiken[Table.table.CellFocus.Y]);
			risiken.RemoveAt(Table.table.CellFocus.Y+1);
			Table.table.CellFocus = new Point(Table.table.CellFocus.X, Table.table.CellFocus.Y-1);
			break;
		case "MoveDown":
			tab.SwapLineData(Table.table.CellFocus.Y, Table.table.CellFocus.Y+1);
			risiken.Insert(Table.table.CellFocus.Y+2, risiken[Table.table.CellFocus.Y]);
			risiken.RemoveAt(Table.table.CellFocus.Y);
			Table.table.CellFocus = new Point(Table.table.CellFocus.X, Table.table.CellFocus.Y+1);
			break;
		}
		Table.Invalidate();
	}
	
	private void UpdateToolbar(Point focus)
	{
		toolbar.DeleteLine.Enabled = (focus.Y >= 0 & focus.Y < Table.matrix.Rows - 1);
		toolbar.InsertBefore.Enabled = (focus.Y >= 0 & focus.Y < Table.matrix.Rows - 1);
		toolbar.InsertAfter.Enabled = (focus.Y >= 0 & focus.Y < Table.matrix.Rows - 1);
		toolbar.MoveUp.Enabled = (focus.Y >= 1 & focus.Y < Table.matrix.Rows -1);
		toolbar.MoveDown.Enabled = (focus.Y >= 0 & focus.Y < Table.matrix.Rows - 2);
	}
	
	protected void UpdateRow(int line)
	{
		Risiko r = new Risiko();
		r.worstcase = (float)matrix[line, 3].Value;
		r.PlanWert = (float)matrix[line, 4].Value;
		r.IstWert = (float)matrix[line, 5].Value;
		r.Sensitivitaet = (float)matrix[line, 7].Value;  // enter sensitivity
		r.Bemerkung = (string)matrix[line, 9].Value;
		matrix[line, 6].Value = r.Abweichung;
		matrix[line, 8].Value = r.Delta;
		matrix[line, 9].Value = r.Bemerkung;

		matrix[line, 8].brush = str.AmpelBrush(r.Delta+str.SchwelleGelb);
	}

	protected void UpdateSum()
	{
		int relmax = 0;
		float sum = 0;
		for(int i=0,n=matrix.Rows-2; i<=n; ++i)
		{
			Evdavik.Elements.Table.BaseTableMatrix.TableCell cellrel = matrix[i, 1];
			Evdavik.Elements.Table.BaseTableMatrix.TableCell celldelta = matrix[i, 8];
			if (cellrel.Value != null)
			{
				relmax = Math.Max(relmax, (int)cellrel.Value);
			}
			if (celldelta.Value != null)
			{
				float f = (celldelta.Value is float) ? (float)celldelta.Value : float.Parse(celldelta.Value.ToString());
				if (!float.IsNaN(f))
				{
					sum += f;
				}
			}
		}

		matrix[matrix.Rows-1, 1].Value = relmax;
		matrix[matrix.Rows-1, 8].Value = sum;
		matrix[matrix.Rows-1, 8].brush = str.AmpelBrush(sum + str.SchwelleGelb);

		if (str.planwert != null)
		{
			Evdavik.Elements.Table.BaseTableMatrix.TableCell c = matrix[matrix.Rows-1, 9];
			float f = str.LetzterMesswert() - str.planwert.value;
			string m = (Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)["SPos.IstAbwg"] + ": {0}");
			c.Value = string.Format(m, (f.ToString()));
		}
	}
}
}
