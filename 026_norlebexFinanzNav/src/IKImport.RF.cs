using System;
using System.Linq;
using System.Windows.Forms;

using norlebex.Risikofaktor;
using Evdavik;
using Evdavik.ExcImport;
using Evdavik.Services;
using ObjectImport = norlebex.KreditSpiegel.ImportKredite.ObjectImport;

namespace norlebex.FinanzNav
{
	public partial class IKImport
	{
		/// <summary>
		/// Imports risk-factor definitions from a selected Excel range. One row per factor:
		/// A = id, B = process ids separated by ';' (empty keeps the default processes),
		/// then pairs of parameter name and value (C/D, E/F, ...). A factor with a known id is replaced.
		/// </summary>
		public static void ImportRFDef(Faktoreninventar fi)
		{
			ImportRange(fi, "A1:H30", ReadRFDef);
		}

		/// <summary>
		/// Imports correlations from a selected Excel range. One row per pair:
		/// A = first factor, B = second factor, C = correlation (-1..1).
		/// </summary>
		public static void ImportRFKorr(Faktoreninventar fi)
		{
			ImportRange(fi, "A1:C300", ReadRFKorr);
		}

		private static void ImportRange(Faktoreninventar fi, string range, Action<Faktoreninventar, ObjectImport> read)
		{
			try
			{
				var seltable = new SelectExcelTable();
				seltable.Range.Text = range;
				// ImportedTable has reported an unknown sheet or range and gives null: nothing is read
				if (seltable.ShowDialog() == DialogResult.OK && seltable.ImportedTable() is object[,] table)
					read(fi, new ObjectImport(table, ObjectImport.FromCellName(seltable.Range.Text.Split(':')[0])));
			}
			catch (SelectExcelWorkbook.ExcelNotFoundException)
			{
				Central.Instance.LocaleConsole().Prompt("AppExc.ExcelNotFound", ConsoleCategory.Warning);
			}
			catch (Exception ex)
			{
				Central.Instance.ErrorHandler().ReportError(ex);
			}
		}

		public static void ReadRFDef(Faktoreninventar fi, ObjectImport data)
		{
			while (data.NextLine())
			{
				try
				{
					string id = data.String(0).Trim();
					if (id.Length == 0)
						continue;
					var rf = new Evdavik.TimeSeries.Risikofaktor(id);
					string procs = data.String(1).Trim();
					if (procs.Length > 0)
						rf.ProcessIDs = procs.Split(';').Select(p => p.Trim()).ToArray();
					for (int c = 2; c + 1 < data.m_data.GetLength(1); c += 2)
						if (data.String(c).Trim().Length > 0)
							rf.Parameter[data.String(c).Trim()] = Convert.ToDouble(data[c + 1]);
					var list = (fi.__Faktoren ?? new Evdavik.TimeSeries.Risikofaktor[0]).ToList();
					int i = list.FindIndex(f => string.Equals(f.id, id, StringComparison.OrdinalIgnoreCase));
					if (i >= 0) list[i] = rf; else list.Add(rf);
					fi.__Faktoren = list.ToArray();
				}
				catch (Exception ex)
				{
					Central.Instance.Console().Prompt(string.Format("Fehler in {0}, Zeile ignoriert\n{1}", data.CellName, ex.Message), ConsoleCategory.Error);
				}
			}
		}

		public static void ReadRFKorr(Faktoreninventar fi, ObjectImport data)
		{
			while (data.NextLine())
			{
				try
				{
					string id1 = data.String(0).Trim(), id2 = data.String(1).Trim();
					if (id1.Length == 0 && id2.Length == 0)
						continue;
					foreach (string id in new[] { id1, id2 })
						if (!fi.ContainsKey(id) && !korritems.Contains(id))
							throw new InvalidOperationException("unbekannter Risikofaktor " + id);
					double k = Convert.ToDouble(data[2]);
					if (k < -1.0 || k > 1.0)
						throw new InvalidOperationException("Korrelation außerhalb [-1;1]");
					fi.korrelationen[id1, id2] = k;
				}
				catch (Exception ex)
				{
					Central.Instance.Console().Prompt(string.Format("Fehler in {0}, Zeile ignoriert\n{1}", data.CellName, ex.Message), ConsoleCategory.Error);
				}
			}
		}
	}
}
