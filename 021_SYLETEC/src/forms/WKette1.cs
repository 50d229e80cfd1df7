/*
 * Shows a value chain in an editable table: one row per activity, followed by a read-only sum row.
 * SetData builds a new matrix from the data set, and GetData writes the edited cells back into it.
 * Each toolbar action works the same way: it reads the edits back with GetData, changes the row
 * order or count on the data set, and rebuilds the table with SetData. Cell edits recompute the
 * sum row and the derived assessment column. SetData must run before the toolbar or the sums are
 * used, because the designer leaves the matrix null.
 */
namespace SYLETEC.forms;

using System.Drawing;
using System.Windows.Forms;

using Microsoft.VisualBasic.CompilerServices;
using Evdavik.Aggr;
using Evdavik.Formatting;

using teldarel.common;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Documents;
using Evdavik.Elements.Table;

using SYLETEC;
using NavBase;
using Evdavik.Services;

public partial class WKette1 : BaseControl
{
    public WKette1()
    {
        InitializeComponent();

        // This handler is attached to the table view, so it is subscribed once. CellChanged is
        // attached to each new matrix inside SetData.
        HeadedTable1.table.FocusChanged += FocusChanged;
    }

    /// <summary>
    /// Füllen der vorhandenen Werte  in die HeadedTable
    /// </summary>
    /// <param name="data">Datensatz</param>
    /// <param name="cur">Einheit</param>
    public void SetData(Wertschoepfungskette data, currency cur)
    {
        // The currency is kept so that rebuilds started by toolbar actions use the same cost
        // format.
        this.cur = cur;

        ILocalizeString langinfo = _CentralServices.Translator(Evdavik.Central.Instance);

        // eine Zeile je Aktivität plus Summenzeile, 8 Spalten
        var matrix = new Evdavik.Elements.Table.FullTableMatrix(data.Length + 1, new[] { typeof(string), typeof(int), typeof(int), typeof(int),
            typeof(string), typeof(string), typeof(float), typeof(float) });

        // Überschriften
        matrix.Column[0].name = langinfo["VC.Wertschöpfungsaktivitaet"];
        matrix.Column[0].width = 170;
        matrix.Column[1].name = langinfo["VC.EinfluesseAuf"];
        matrix.Column[1].width = 120;
        matrix.Column[2].name = langinfo["VC.Bedeutung"];
        matrix.Column[2].width = 100;
        matrix.Column[3].name = langinfo["VC.Bewertung"];
        matrix.Column[3].width = 100;
        matrix.Column[4].name = langinfo["VC.Beurteilung"];
        matrix.Column[4].width = 120;
        matrix.Column[5].name = langinfo["VC.Kompetenzschwerpunkte"];
        matrix.Column[5].width = 170;
        matrix.Column[6].name = langinfo["VC.Mitarbeiter"];
        matrix.Column[6].width = 80;
        matrix.Column[7].name = langinfo["VC.Kosten"];
        matrix.Column[7].width = 80;

        // Einfluss auf: Drop down Editor mit dem Erfolgsfaktor
        matrix.ColumnEditor[1] = new DropDownEditor([ "", langinfo["VC.OrganisationPlanung"], langinfo["VC.ProduktionTechnologie"], langinfo["VC.MitarbeiterFührung"], langinfo["VC.Marktorientierung"] ],
                                                          new object[] { -1, 1, 2, 3, 4 }, 0);
        // Relevanz: Drop Down Editor auf die Auswahl Relevanz + Bewertungstexte
        matrix.ColumnEditor[2] = new DropDownEditor(Wertschoepfungsstufe.relevanztexte, new object[] { 1, 2, 3 }, 0);
        // Each DropDownEditor maps display texts to stored values by position. In column 1 the
        // blank entry stores -1 and the four factors store 1 to 4. Relevance stores 1 to 3 and
        // rating stores 1 to 5.
        matrix.ColumnEditor[3] = new DropDownEditor(Wertschoepfungsstufe.bewertungstexte, new object[] { 1, 2, 3, 4, 5 }, 0);

 

        // Drop Down Editor für die Kompetenztexte
        matrix.ColumnEditor[5] = new TextDropDownEditor([ langinfo["WK.Vertriebskompetenz"], langinfo["WK.Kundennaehe"], langinfo["WK.Flex"],
                                                                    langinfo["WK.Innovation"], langinfo["WK.Produktion"], langinfo["WK.Quali"],
                                                                    langinfo["WK.Strategie"], langinfo["WK.Kosten"], langinfo["WK.Netzwerk"],
                                                                    langinfo["WK.Marken"], langinfo["WK.Finanz"], langinfo["WK.Sachmittel"] ]);

        // One counter serves both loops below.
        int i;

        // 
        // übertragen die Daten in die HeadedTable
        for (i=0; i <= data.Length - 1; i++)
        {
            // Rows 0 to data.Length-1 hold the activities. Row data.Length is the sum row.
            matrix[i, 0].Value = data[i].aktion;
            matrix[i, 1].Value = data[i].einfluss;
            matrix[i, 2].Value = data[i].relevanz;
            matrix[i, 3].Value = data[i].bewertung;
            // The assessment is derived from relevance and rating. It is read-only, GetData does
            // not read it back, and OnCellChanged recomputes it.
            matrix[i, 4].Value = data[i].BeurteilungsText();
            matrix[i, 4].textcolor = data[i].BeurteilungsFarbe();
            matrix[i, 4].brush = new SolidBrush(Color.FromArgb(185, 233, 220));
            matrix[i, 4].ReadOnly = true;
            matrix[i, 5].Value = data[i].kompetenz;
            matrix[i, 6].Value = data[i].MitarbeiterZahl;
            matrix[i, 6].align = ContentAlignment.MiddleRight;
            // Staff counts are shown without a unit, while costs use the currency format.
            matrix[i, 6].FormatString = currency.unitlessbrief;
            matrix[i, 7].Value = data[i].Kosten;
            matrix[i, 7].align = ContentAlignment.MiddleRight;
            matrix[i, 7].FormatString = cur;
            // Row headers count from 1, while matrix rows count from 0.
            matrix.Row[i].name = $"{i + 1}";
            matrix.Row[i].align = ContentAlignment.MiddleCenter;
        }

        // formatiert die letzte Zeile
        var loopTo1 = 7;
        // Columns 0 to 5 of the sum row are gray filler. Columns 6 and 7, the two summed columns,
        // are ivory and right-aligned. A black top frame separates the row from the activities.
        for (i = 0; i <= loopTo1; i++)
        {
            matrix[data.Length, i].ReadOnly = true;
            if (i < 6)
            {
                matrix[data.Length, i].brush = Brushes.LightGray;
            }
            else
            {
                matrix[data.Length, i].brush = Brushes.Ivory;
                matrix[data.Length, i].align = ContentAlignment.MiddleRight;
            }

            matrix[data.Length, i].TopFrame = Pens.Black;
        }

        // Only the cost sum gets a format string. The staff sum in column 6 has none set here.
        matrix[data.Length, 7].FormatString = cur;

        // mehr Platz für die Zwischenüberschriften schaffen, Textumbruch der Überschriften

        HeadedTable1.RowHeader.Width = 20;
        // Each call replaces the previous matrix, so every toolbar action produces a fresh table.
        HeadedTable1.matrix = matrix;
        HeadedTable1.ColumnHeader.WordWrap = true;
        HeadedTable1.PerformLayout();

        this.data = data; // local storage
        // The handler is subscribed only after the cells are filled, so the initial assignments
        // above trigger no recalculation.
        matrix.CellChanged += OnCellChanged; // calculate new line if values changed
        // The row count may have changed, so the button states are refreshed for the current
        // focus.
        UpdateToolbar(HeadedTable1.table.CellFocus);

        // initiated with constants
        UpdateSum(6);
        // The sum cells are filled explicitly, because no CellChanged event fired while the table
        // was built.
        UpdateSum(7);
    }

    /// <summary>
    /// Auslesen der bearbeiteten Datensätze aus der HeadedTable
    /// </summary>
    /// <param name="data">Datensatz</param>
    public void GetData(ref Wertschoepfungskette data)
    {
        var matrix = (Evdavik.Elements.Table.FullTableMatrix)HeadedTable1.matrix;

        // The loop covers only data.Length rows, so the sum row and column 4 are skipped. Values
        // are written into existing entries, so the data set must not have more entries than the
        // matrix has activity rows.
        for (int i = 0, loopTo = data.Length - 1; i <= loopTo; i++)
        {
            data[i].aktion          = Conversions.ToString(matrix[i, 0].Value);
            data[i].einfluss        = Conversions.ToInteger(matrix[i, 1].Value);
            data[i].relevanz        = Conversions.ToInteger(matrix[i, 2].Value);
            data[i].bewertung       = Conversions.ToInteger(matrix[i, 3].Value);
            data[i].kompetenz           = Conversions.ToString(matrix[i, 5].Value);
            data[i].MitarbeiterZahl = Conversions.ToSingle(matrix[i, 6].Value);
            data[i].Kosten          = Conversions.ToSingle(matrix[i, 7].Value);
        }
    }

    // --------------------------------------------------------------------------

    private void LineUp(int line)
    {
        // retain focus
        Point focus = HeadedTable1.table.CellFocus;
        // Pending edits are read back before the swap, so they survive the rebuild.
        GetData(ref data);

        if (line > 0 && line < data.Length)
        {
            (data[line - 1], data[line]) = (data[line], data[line - 1]);
            SetData(data, cur);
            focus.Y--;
            // The focus captured before SetData is restored after the rebuild.
            HeadedTable1.table.CellFocus = focus;
        }
    }

    private void LineDown(int line)
    {
        // retain focus
        Point focus = HeadedTable1.table.CellFocus;
        GetData(ref data);

        // The last activity (data.Length-1) cannot move down into the sum row.
        if (line >= 0 && line < data.Length - 1)
        {
            (data[line + 1], data[line]) = (data[line], data[line + 1]);
            SetData(data, cur);
            focus.Y++;
            HeadedTable1.table.CellFocus = focus;
        }
    }

    private void DeleteLine(int line)
    {
  
        // The dialog appears only when confirmation is enabled. Otherwise the condition
        // short-circuits and the line is deleted directly.
        if (!GeneralOptions.CurrentInstance.confirmdelete || MessageBox.Show(_CentralServices.Translator(Evdavik.Central.Instance)["VC.AktivitätWirklichLöschen"], Program.AppName, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation) == DialogResult.Yes)
        {
            GetData(ref data);
            data.Delete(line);
            SetData(data, cur);
        }
    }

    private void InsertAbove(int line)
    {
        GetData(ref data);
        // The new entry takes index line, which places it above the focused row.
        data.InsertAt(line);
        SetData(data, cur);
    }

    private void InsertBelow(int line)
    {
        GetData(ref data);
        // Inserting at line+1 places the new entry directly below the focused row.
        data.InsertAt(line + 1);
        SetData(data, cur);
    }

    private void toolbar_ButtonClick(object sender, ToolBarButtonClickEventArgs e)
    {
        // Tags that match none of the branches are ignored.
        string Tag = Conversions.ToString(e.Button.Tag);

        if (Tag == "InsertAfter")
        {
            InsertBelow(HeadedTable1.table.CellFocus.Y);
        }
        else if (Tag == "InsertBefore")
        {
            InsertAbove(HeadedTable1.table.CellFocus.Y);
        }
        else if (Tag == "AddLine")
        {
            // Rows-2 is the index of the last activity. For example, with 5 activities Rows is 6,
            // so InsertBelow(4) calls InsertAt(5), which appends the new entry just before the sum
            // row. With no activities, Rows is 1 and InsertAt(0) is called.
            InsertBelow((int)HeadedTable1.matrix.Rows - 2);
        }
        else if (Tag == "DeleteLine")
        {
            DeleteLine(HeadedTable1.table.CellFocus.Y);
        }
        else if (Tag == "MoveUp")
        {
            LineUp(HeadedTable1.table.CellFocus.Y);
        }
        else if (Tag == "MoveDown")
        {
            LineDown(HeadedTable1.table.CellFocus.Y);
        }
    }

    private void UpdateToolbar(Point focus)
    {
        // Editing buttons are enabled only on activity rows, 0 to Rows-2. MoveUp also needs row 1
        // or higher, and MoveDown needs row Rows-3 or lower. With 4 activities (Rows 5), MoveDown
        // is enabled on rows 0 to 2 and MoveUp on rows 1 to 3.
        toolbar.DeleteLine.Enabled = focus.Y >= 0 && focus.Y < HeadedTable1.matrix.Rows - 1;
        toolbar.InsertBefore.Enabled = focus.Y >= 0 && focus.Y < HeadedTable1.matrix.Rows - 1;
        toolbar.InsertAfter.Enabled = focus.Y >= 0 && focus.Y < HeadedTable1.matrix.Rows - 1;
        toolbar.MoveUp.Enabled = focus.Y >= 1 && focus.Y < HeadedTable1.matrix.Rows - 1;
        toolbar.MoveDown.Enabled = focus.Y >= 0 && focus.Y < HeadedTable1.matrix.Rows - 2;
    }

    private void FocusChanged(TableView.FocusDirection direction, Point focus)
    {
        UpdateToolbar(focus);
    }

    // --------------------------------------------------------------------------

    /// <summary>
    /// Summenbildung einer Spalte in der letzten Zeile
    /// </summary>
    /// <param name="column"></param>
    private void UpdateSum(int column)
    {
        var sum = 0.0f;
        var matrix = (Evdavik.Elements.Table.FullTableMatrix)HeadedTable1.matrix;

        int i;
        var loopTo = (int)matrix.Rows - 2;
        for (i = 0; i <= loopTo; i++)
            sum = Conversions.ToSingle(Operators.AddObject(sum, matrix[i, column].Value));
        // The last row receives the total of all activity rows.
        matrix[(int)matrix.Rows - 1, column].Value = sum;
    }

    protected void OnCellChanged(BaseTableMatrix.CellChangedArgs c)
    {
        var matrix = (Evdavik.Elements.Table.FullTableMatrix)HeadedTable1.matrix;

        // Edits in the sum row itself are ignored.
        if ((c.column == 6 || c.column == 7) && c.row < matrix.Rows - 1)
            UpdateSum(c.column);

        // Wenn der Wert "Relevanz" oder "Bewertung" geändert wird, dann Beurteilung anpassen
        if ((c.column == 2 || c.column == 3) && c.row < matrix.Rows - 1)
        {
            // A temporary entry is built only to derive the text and color from the two ratings,
            // using the same methods SetData uses.
            var tmp = new Wertschoepfungsstufe
            {
                relevanz = Conversions.ToInteger(matrix[c.row, 2].Value),
                bewertung = Conversions.ToInteger(matrix[c.row, 3].Value)
            };
            matrix[c.row, 4].Value = tmp.BeurteilungsText();
            matrix[c.row, 4].textcolor = tmp.BeurteilungsFarbe();
        }
    }

    /// <summary>
    /// This holds the data set last passed to SetData. GetData and the toolbar actions change it,
    /// and SetData then rebuilds the table from it.
    /// </summary>
    protected Wertschoepfungskette data;
    /// <summary>
    /// durch globalization wird hier die jeweilige Landeswährung eingegeben.
    /// </summary>
    private currency cur;

     
}
