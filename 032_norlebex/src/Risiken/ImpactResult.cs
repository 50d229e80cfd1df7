/*
 * Builds a matrix of cells from per-period impact results, one row per change and one column per
 * target, and lets callers look cells up either by row and column objects or by names, limit and
 * period. The constructor fills every cell once. Each row and column Index addresses the matrix
 * directly, so it must lie within its array's length.
 */
using Evdavik;
using static Evdavik.Central;
using Evdavik.Formatting;
using System;
using System.Collections.Generic;
using System.Linq;
using norlebex.Risiken.Zielwert;

namespace norlebex.Risiken
{
	public class ImpactResult
	{
		public class Stripe
		{
			public string Name { get; set; }
			public INumberFormat<double> FormatString { get; set; }
			public string Label { get; set; }
			public int Index { get; set; }
		}
		public class Row : Stripe
		{
			public double[] OrgValuePerPeriod { get; set; }
		}

		public class Column : Stripe
		{
			public ZLimitedPosition Ziel { get; set; }

			public int ComputationPeriod { get; set; }

			public double OrgValue { get; set; }
		}

		public struct Cell
		{
			public double Änderungswert { get; set; }
			public double Zielwert { get; set; }
			public bool Highlight { get; set; }
		}

		/// <summary>
		/// Rows and columns are placed at their Index value, not at their position in the arrays.
		/// </summary>
		Cell[,] matrix;

		public Row[] Rows { get; }
		public Column[] Columns { get; }

		public string Bezeichnung { get; }

		public ImpactResult(string bezeichnung, Row[] rows, Column[] columns, IReadOnlyDictionary<string, ResultOneÄnderungspositionAllPeriods> impacts)
		{
			Bezeichnung = bezeichnung;
			Rows = rows;
			Columns = columns;
			matrix = new Cell[rows.Length, columns.Length];
			foreach (var row in rows)
			{
				// impacts needs an entry for every row name, or the dictionary lookup throws.
				var i = impacts[row.Name];
				foreach (var col in columns)
				{
					var ii = (RatingImpactMultiYear.RPA)i.Periods[col.ComputationPeriod];
					// A missing period result yields a cell whose two values are both NaN.
					if (ii == null)
						matrix[row.Index, col.Index] = new Cell { Zielwert = double.NaN, Änderungswert = double.NaN };
					else
					{
						// Takes the first value keyed by the column's target position; if none
						// matches or AllValues is null, the value becomes NaN.
						var comparisonResult = ii.AllValues?.Where(x => x.Key == col.Ziel.Position)?.Select(x => x.Value)?.FirstOrDefault();
						var comparisonValue = comparisonResult.HasValue ? comparisonResult.GetValueOrDefault() : double.NaN;
						// Highlight marks the cell whose column target is the result's own
						// XPosition.
						matrix[row.Index, col.Index] = new Cell { Änderungswert = ii.XValue, Zielwert = comparisonValue, Highlight = col.Ziel == ii.XPosition };
					}
				}
			}
		}

		public Cell this[Row aenderung, Column ziel] => matrix[aenderung.Index, ziel.Index];

		/// <summary>
		/// R and C use First and throw when nothing matches; C compares limits within 0.0001, so
		/// 0.5 finds a column whose limit is 0.50005.
		/// </summary>
		public Cell this[string aenderung,string ziel, double grenzwert, int period] => this[R(aenderung), C(ziel, grenzwert, period)];

		/// <summary>
		/// Change/Änderung
		/// </summary>
		public Row R(string name) => Rows.First(x => x.Name == name);
		/// <summary>
		/// Comparison/Vergleichsergebnis (VE)
		/// </summary>
		public Column C(string name, double grenzwert, int period) => Columns.First(x => x.Name == name && x.ComputationPeriod == period && Math.Abs(x.Ziel.Zielwert - grenzwert) < 0.0001);
	}
}
