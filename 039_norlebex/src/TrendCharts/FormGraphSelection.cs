/*
 * Modal dialog for choosing which double-valued template properties get trend charts. The
 * constructor fills a checkbox list from the global plan templates. Each item shows a translated
 * label and keeps the property name in its Tag. doselect creates the dialog and pushes the
 * document's current TrendCharts through the Trend setter to tick matching items. On OK it writes
 * the ticked names back to the document. The two preset buttons replace all ticks with fixed name
 * lists.
 */
using teldarel;
using teldarel.data;
using Evdavik;
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using Services = Evdavik.Services;

namespace norlebex.TrendCharts;
[ComVisible(false)]
public class FormGraphSelection : Form
{
	private IContainer components;
	internal Button ButtonSonstigeKennzahlen;
	internal Button ButtonTopKennzahlen;
	internal Button Cancel;
	internal Button ClearAll;
	internal ColumnHeader Kennzahl;
	internal ListView ListView1;
	internal Button OK;
	/// <summary>
	/// Holds the chart set last given through Trend.
	/// </summary>
	private teldarel.data.TrendCharts tr;
	protected override void Dispose(bool disposing)
	{
		if (disposing && components != null)
		{
			components.Dispose();
		}
		base.Dispose(disposing);
	}
	[DebuggerStepThrough]
	private void InitializeComponent()
	{
		ListView1 = new ListView();
		Kennzahl = new ColumnHeader();
		OK = new Button();
		Cancel = new Button();
		ClearAll = new Button();
		ButtonTopKennzahlen = new Button();
		ButtonSonstigeKennzahlen = new Button();
		SuspendLayout();
		ListView1.Anchor = (AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right);
		ListView1.CheckBoxes = true;
		ListView1.Columns.AddRange(new ColumnHeader[1] { Kennzahl });
		ListView1.Location = new Point(8, 8);
		ListView1.MultiSelect = false;
		ListView1.Name = "ListView1";
		ListView1.Size = new Size(304, 263);
		ListView1.Sorting = SortOrder.Ascending;
		ListView1.TabIndex = 0;
		ListView1.View = View.Details;
		Kennzahl.Text = "Kennzahl";
		Kennzahl.Width = 300;
		OK.Anchor = AnchorStyles.Top | AnchorStyles.Right;
		OK.Location = new Point(328, 16);
		OK.Name = "OK";
		OK.Size = new Size(80, 23);
		OK.TabIndex = 1;
		OK.Text = "OK";
		Cancel.Anchor = AnchorStyles.Top | AnchorStyles.Right;
		Cancel.DialogResult = DialogResult.Cancel;
		Cancel.Location = new Point(328, 48);
		Cancel.Name = "Cancel";
		Cancel.Size = new Size(80, 23);
		Cancel.TabIndex = 2;
		Cancel.Text = "Abbrechen";
		ClearAll.Anchor = AnchorStyles.Top | AnchorStyles.Right;
		ClearAll.Location = new Point(328, 240);
		ClearAll.Name = "ClearAll";
		ClearAll.Size = new Size(80, 23);
		ClearAll.TabIndex = 4;
		ClearAll.Text = "Alle Löschen";
		ButtonTopKennzahlen.Anchor = AnchorStyles.Top | AnchorStyles.Right;
		ButtonTopKennzahlen.Location = new Point(328, 88);
		ButtonTopKennzahlen.Name = "ButtonTopKennzahlen";
		ButtonTopKennzahlen.Size = new Size(80, 23);
		ButtonTopKennzahlen.TabIndex = 5;
		ButtonTopKennzahlen.Text = "TOP-Kennz.";
		ButtonSonstigeKennzahlen.Anchor = AnchorStyles.Top | AnchorStyles.Right;
		ButtonSonstigeKennzahlen.Location = new Point(328, 120);
		ButtonSonstigeKennzahlen.Name = "ButtonSonstigeKennzahlen";
		ButtonSonstigeKennzahlen.Size = new Size(80, 23);
		ButtonSonstigeKennzahlen.TabIndex = 7;
		ButtonSonstigeKennzahlen.Text = "Sonst.Kennz.";
		AcceptButton = OK;
		AutoScaleBaseSize = new Size(5, 13);
		CancelButton = Cancel;
		ClientSize = new Size(416, 280);
		Controls.AddRange(new Control[6] { ButtonSonstigeKennzahlen, ButtonTopKennzahlen, ClearAll, Cancel, OK, ListView1 });
		FormBorderStyle = FormBorderStyle.SizableToolWindow;
		MaximizeBox = false;
		MinimizeBox = false;
		Name = "FormGraphSelection";
		ShowInTaskbar = false;
		SizeGripStyle = SizeGripStyle.Show;
		Text = "Auswahl Trend-Grafiken";
		ResumeLayout(false);
	}
	/// <summary>
	/// Write-only: set it after construction, because the constructor is what creates the items.
	/// Any item whose name is not in the set is unticked.
	/// </summary>
	public teldarel.data.TrendCharts Trend
	{
		set
		{
			tr = value;
			foreach (ListViewItem item in ListView1.Items)
			{
				// Matching uses the Tag, which holds the template name, never the translated text
				// shown in the list.
				item.Checked = tr.Contains(item.Tag?.ToString());
			}
		}
	}
	public FormGraphSelection()
	{
		InitializeComponent();
		// Only templates with DataType double and a non-empty label in the default language
		// attribute are listed. For example, a string-typed property, or a double without a label,
		// is skipped.
		foreach (Evdavik.Properties.PropertyValueTemplate template in Services._GlobalTemplates.GlobalTemplates(Central.Instance).plantemplate.SourceTemplate.GetTemplates())
		{
			string text = template.GetAttribute<string>(Evdavik.Aggr.GeneralOptions.CurrentInstance.defaultLangAttribute);
			if (template.DataType == typeof(double) & !string.IsNullOrEmpty(text))
			{
				ListView1.Items.Add(text).Tag = template.Name;
			}
		}
		// Translated captions overwrite the German design-time texts set in InitializeComponent.
		ILocalizeString i18n = Services._CentralServices.Translator(Central.Instance);
		Kennzahl.Text = i18n["Trend.Kennzahl"];
		OK.Text = i18n["OK"];
		Cancel.Text = i18n["Cancel"];
		ButtonTopKennzahlen.Text = i18n["Trend.Top"];
		ButtonSonstigeKennzahlen.Text = i18n["Trend.Sonst"];
		ClearAll.Text = i18n["Trend.ClearAll"];
		Text = i18n["Trend.Caption"];
		ButtonSonstigeKennzahlen.Click += SonstigeKennzahlen_Click;
		ButtonTopKennzahlen.Click += TopKennzahlen_Click;
		Cancel.Click += Cancel_Click;
		ClearAll.Click += ClearAll_Click;
		ListView1.SizeChanged += ListView1_SizeChanged;
		OK.Click += OK_Click;
	}
	private void Cancel_Click(object sender, EventArgs e)
	{
		DialogResult = DialogResult.Cancel;
		Close();
	}
	private void ClearAll_Click(object sender, EventArgs e)
	{
		foreach (ListViewItem item in ListView1.Items)
		{
			item.Checked = false;
		}
	}
	/// <summary>
	/// Cancel or closing the dialog leaves the document's chart selection unchanged. The using
	/// block disposes the form once ShowDialog returns.
	/// </summary>
	public static void doselect(Evdavik.Documents.IDocument doc)
	{
		using FormGraphSelection formGraphSelection = new FormGraphSelection
		{
			Trend = doc.Get(UP.TrendCharts)
		};
		if (formGraphSelection.ShowDialog() == DialogResult.OK)
		{
			// Replaces the document's selection with the ticked names from GetSelection.
			doc.Get(UP.TrendCharts).SetSelection(formGraphSelection.GetSelection());
		}
	}
	/// <summary>
	/// Returns the Tags of ticked items in list order, which is ascending by label. Returns an
	/// empty array when nothing is ticked.
	/// </summary>
	protected string[] GetSelection()
	{
		return (from l in ListView1.Items.Cast<ListViewItem>()
			where l.Checked
			select l.Tag?.ToString()).ToArray();
	}
	private void ListView1_SizeChanged(object sender, EventArgs e)
	{
		// Keeps the single column exactly as wide as the list's client area when the resizable
		// window changes size.
		ListView1.Columns[0].Width = ListView1.ClientRectangle.Width;
	}
	private void OK_Click(object sender, EventArgs e)
	{
		DialogResult = DialogResult.OK;
		Close();
	}
	/// <summary>
	/// Overwrites every tick rather than adding to the current ones. Preset names with no matching
	/// item are ignored.
	/// </summary>
	private void SetSelection(teldarel.data.TrendCharts selection)
	{
		foreach (ListViewItem item in ListView1.Items)
		{
			item.Checked = selection.Contains(item.Tag?.ToString());
		}
	}
	private void SonstigeKennzahlen_Click(object sender, EventArgs e)
	{
		SetSelection(SonstigeKennzahlen());
	}
	private void Standard_Click(object sender, EventArgs e)
	{
	}
	private void TopKennzahlen_Click(object sender, EventArgs e)
	{
		SetSelection(Topkennzahlen());
	}
	/// <summary>
	/// Public, so code outside the dialog can obtain the same preset set.
	/// </summary>
	public static teldarel.data.TrendCharts Topkennzahlen()
	{
		teldarel.data.TrendCharts trendCharts = new teldarel.data.TrendCharts();
		trendCharts.SetSelection("eigenkapitalquotewirtschaftlichbereinigt", "dynamischerVerschuldungsgrad_a", "Zinsdeckungsquote", "DeckungsbeitragsMarge", "CashFlowMarge", "EBITMarge", "Umsatzrendite", "SpezifischerDeckungsbeitrag", "KapitalumschlagOperativ", "GKR_ROCE", "QuickRatio", "Anlagendeckungsgrad2", "Finanzrating");
		return trendCharts;
	}
	protected static teldarel.data.TrendCharts SonstigeKennzahlen()
	{
		teldarel.data.TrendCharts trendCharts = new teldarel.data.TrendCharts();
		// Broader preset that overlaps the top list; pressing its button replaces the current
		// ticks instead of adding to them.
		trendCharts.SetSelection("BilanzSummeBereinigt", "eigenkapitalbilanziell", "eigenkapitalquotebilanziell", "eigenkapitalwirtschaftlichbereinigt", "eigenkapitalquotewirtschaftlichbereinigt", "betriebsnotwendigesVermoegenCE", "nichtBetriebsnotwendigesVermoegen", "EigenkapitalrenditeVorSteuern", "GKR_ROCE", "VerzinsungNichtbetriebsnotwendigesVermoegen", "Umsatzrendite", "kurzfristigesFremdkapital", "umsatz", "EBITMarge", "cashflow", "CashFlowMarge", "freecashflow", "KapitalumschlagOperativ", "Wertschoepfungsanteil", "DeckungsbeitragsMarge", "SpezifischerDeckungsbeitrag", "Liquiditaet1Grad", "Liquiditaet2Grad", "Liquiditaet3Grad", "dynamischerVerschuldungsgrad_a", "dynamischerVerschuldungsgrad_b", "Anlagendeckungsgrad1", "Anlagendeckungsgrad2", "QuickRatio", "KapitalRueckflussquoteBereinigt", "Zinsdeckungsquote", "DebitorenFristKalendertage", "KreditorenFristKalendertage", "VorratsreichweiteVorprodukteKalendertage", "VorratsreichweiteHalbUndFertigprodukteKalendertage");
		return trendCharts;
	}
}
