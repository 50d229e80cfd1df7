/*
 * Writes TableDef tables into an Excel worksheet through the interop library. The first
 * ExportTable overload opens a visible workbook with one sheet, exports the table there and names
 * the sheet from a translated text. It returns an ExportInfo holding that worksheet and the next
 * free 1-based row, which the second overload uses to append further tables below. DoExportTable
 * fills the cell range through table.ExportExcel, then converts the screen-pixel column widths and
 * row heights into Excel units. COM errors are reported on the localized console and give null, or
 * skip the append.
 */
using System;
using System.Drawing;
using System.Drawing.Printing;
using System.Drawing.Text;
using System.Drawing.Imaging;
using Evdavik.Formatting;
using Ext = teldarel.common;
using Excel = Microsoft.Office.Interop.Excel;

namespace Evdavik.Elements.Table
{
	public class excelexport
	{
		// Umrechnung Row-Column mit 0 als Basis in Excel A1-Schreibweise
		public static string RCtoA1(int row, int column)
		{
			if (column >= 255) throw new InvalidOperationException("Excel column > 255");
			if (row >= 65535) throw new InvalidOperationException("Excel row > 65535");
			// Gives at most two letters; e.g. column 27 gives 27/26=1 → "A" and 27%26=1 → "B", so
			// row 0 becomes "AB1", while column 0 gives "A".
			string col = (column>=26)?Convert.ToChar(Convert.ToByte('A') - 1 + column/26).ToString():string.Empty;
			return string.Format("{0}{1}{2}",col,(char)('A'+column%26),row+1);
		}

		// Tabelle wird in Excel exportiert, falls möglich wird das Worksheet zurückgegeben
		public static ExportInfo ExportTable(Graphics g,TableDef table,Documents.IReadonlyDoc document)
		{
			// An empty table is reported and Excel is never started.
			if ((table.RowCount() == 0) || (table.ColumnCount() == 0))
			{
				Services._CentralServices.LocaleConsole(Central.Instance).Prompt
					("Exc.TableEmpty", ConsoleCategory.LocSpecial);
				return null;
			}
			try
			{
				Excel.Application excel = new Excel.Application(); // stand-in of ProgId "Excel.Application" (stubs/Excel), no COM here
				if (excel == null) return null;
				excel.Visible = true;
				Excel.Sheets worksheets = excel.Workbooks.Add(Excel.XlWBATemplate.xlWBATWorksheet).Worksheets;
				// Excel collections are 1-based, and writing starts at row 1.
				ExportInfo info = new ExportInfo((Excel._Worksheet)worksheets[1],1);
				DoExportTable(info,g,table,document);
				// Name des Worksheet nach Worksheetnamen und Vorlage setzen. Zeichen, die Excel nicht mag sind nicht erlaubt
				string wsname = Services._CentralServices.Translator(Central.Instance)["Exc.Worksheetname"];
				// Truncation comes first; every replacement is one character for one, so the name
				// stays within 31 characters.
				if (wsname.Length>31) wsname = wsname.Substring(0,31);
				wsname = wsname.Replace(":","-");
				wsname = wsname.Replace("\\","-");
				wsname = wsname.Replace("/","-");
				wsname = wsname.Replace("?","-");
				wsname = wsname.Replace("*","-");
				wsname = wsname.Replace("[","(");
				wsname = wsname.Replace("]",")");
				info.worksheet.Name = wsname;
				return info;
			}
			catch (System.Runtime.InteropServices.COMException exx)
			{
				Services._CentralServices.LocaleConsole(Central.Instance).Prompt
					(string.Format(Services._CentralServices.Translator(Central.Instance)["Exc.Error"],exx.Message),ConsoleCategory.Error);
				return null;
			}
		}

		// Doexport ... der eigentliche Export der Tabelle
		protected static void DoExportTable(ExportInfo info,Graphics g,TableDef table,Documents.IReadonlyDoc document)
		{
			Excel.Range em = (Excel.Range)info.worksheet.Cells[info.nextline,1];
			// Points per column-width unit, scaled by DpiX/72 into pixels per unit, so a width in
			// pixels divided by it gives a ColumnWidth value.
			double maxwidth = em.Width/em.ColumnWidth;
			maxwidth *= g.DpiX/72f;
			// Converts 1-based nextline to 0-based rows; e.g. nextline 1 with 3 rows and 2 columns
			// gives "A1" to "B3".
			Excel.Range r = info.worksheet.Range[RCtoA1(info.nextline-1,0),RCtoA1(info.nextline+table.RowCount()-2,table.ColumnCount()-1)];
			r.WrapText = true;
			table.CurrencyFormat = document.Get<Ext.currency>("currency");
			table.ExportExcel(r);
			// Columnwidth
			for (int i=1;i<=table.ColumnCount();i++)
			{
				Excel.Range c = (Excel.Range)info.worksheet.Cells[info.nextline,i];
				c.ColumnWidth = (object)(table.Columns[i-1].realwidth/maxwidth);
			}
			// AutoFit runs first, so the loop below only raises rows that are lower than the table
			// height; e.g. 20 px at 96 dpi becomes 15 pt.
			r.Rows.AutoFit();
			// Mindestgrößem für Zeilen
			for (int i=0;i<table.RowCount();i++)
			{
				Excel.Range c = (Excel.Range)r.Cells[i+1,1];
				c.RowHeight = Math.Max((double)c.RowHeight,(double)(table.rows[i].height/g.DpiX*72f));
			}
			// Advances past this table so the next appended table starts directly below it.
			info.nextline+=table.RowCount();
		}

		// Tabelle anhängen
		public static void ExportTable(ExportInfo info,Graphics g,TableDef table,Documents.IReadonlyDoc document)
		{
			// Empty tables are skipped here without any message.
			if ((table.RowCount() > 0) && (table.ColumnCount() > 0))
			{
				try
				{
					DoExportTable(info,g,table,document);
				}
				catch (System.Runtime.InteropServices.COMException exx)
				{
					Services._CentralServices.LocaleConsole(Central.Instance).Prompt
						(string.Format(Services._CentralServices.Translator(Central.Instance)["Exc.Error"],exx.Message),ConsoleCategory.Error);
				}
			}
		}
	
		// Infostruktur für den Export
		public class ExportInfo
		{
			public Excel._Worksheet worksheet;
			/// <summary>
			/// 1-based worksheet row where the next table is written.
			/// </summary>
			public int nextline;
        
			// Konstruktion
			public ExportInfo(Excel._Worksheet worksheet,int nextline)
			{
				this.worksheet = worksheet;
				this.nextline = nextline;
			}
		}
	}
}
