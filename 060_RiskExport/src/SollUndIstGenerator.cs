/*
 * Turns a Model.SollUndIst into a lazy sequence of OpenXml Word elements: a headline paragraph,
 * then a subheadline per group, then each group element as a four-column table followed by a line
 * break. Each table's first row comes from the element's Title and the rest from its Rows.
 * Headline rows and data rows get separate cell, paragraph and run formatting. In data rows, the
 * fourth cell's shading and text color come from the row's Comparison value through the ToShading
 * and ToColor extensions.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using DT = DocumentFormat.OpenXml.Wordprocessing;

namespace RiskExport {
	internal static class SollUndIstGenerator {
		/// <summary>
		/// This is an iterator, so the style lookups and paragraph generation run only when the
		/// caller enumerates the result. Groups use the style one level below
		/// governingHeadlineLevel; for level 2, the title uses level 2's style and group titles use
		/// level 3's.
		/// </summary>
		public static IEnumerable<DocumentFormat.OpenXml.OpenXmlElement> GenerateSollUndIst(Tuple<int, string>[] styleIds, int governingHeadlineLevel, Model.SollUndIst sollUndIst) {
			string headlineId = WordTemplating.LookupStyleId(styleIds, governingHeadlineLevel);
			string subheadlineId = WordTemplating.LookupStyleId(styleIds, governingHeadlineLevel + 1);

			yield return WordGenerator.Structural.GenerateParagraph(headlineId, sollUndIst.Title);

			foreach (var group in sollUndIst.Groups) {
				yield return WordGenerator.Structural.GenerateParagraph(subheadlineId, group.Title);

				foreach (var element in group.Elements) {
					yield return GenerateSollUndIstElement(element);
					// A line break follows every table, including the last one in a group.
					yield return WordGenerator.Structural.GenerateLineBreak();
				}
			}
		}

		public static DT.Table GenerateSollUndIstElement(Model.SollUndIstElement element) {
			// Widths of the four table columns, used for the grid and for each cell's width. Both
			// row renderers index this array by cell position, so a row with more than four cells
			// throws IndexOutOfRangeException.
			int[] columns = new int[] { 6095, 1360, 1360, 2720 };
			DT.TableProperties tableProperties = WordGenerator.WTable.GenerateTableProperties("StrategienavigatorSoll-IstTabelle", columns);
			// Rows that are neither a headline nor data keep the empty cell array and become empty
			// table rows. The Title row is always emitted first.
			DT.TableRow[] tableRows = Enumerate(element).Select(r => {
				var cells = new DT.TableCell[0];
				if (r is Model.SollUndIstHeadline headline) {
					cells = RenderSollUndIstHeadline(columns, headline);
				}
				if (r is Model.SollUndIstData data) {
					cells = RenderSollUndIstData(columns, data);
				}
				return WordGenerator.WTable.GenerateTableRow(cells);
			}).ToArray();
			return WordGenerator.WTable.GenerateTable(tableProperties, WordGenerator.WTable.GenerateTableGrid(columns), tableRows);
		}

		/// <summary>
		/// Maps each comparison value to a plain background shading for the fourth data cell.
		/// CUEBERDECKUNG_ABBAUEN and DUNTERDECKUNG_GESCHLOSSEN share one shading value.
		/// </summary>
		public static DT.Shading ToShading(this teldarel.data.VersicherungSollIstVergleich vergleich) {
			switch (vergleich) {
			case teldarel.data.VersicherungSollIstVergleich.AChtSCHUTZ_VERSTAERKEN:
				return WordGenerator.WTable.GeneratePlaingShading("92D050");
			case teldarel.data.VersicherungSollIstVergleich.BDECKUNG_VOLLSTAENDIG_NICHT_GEPRUEFT:
				return WordGenerator.WTable.GeneratePlaingShading("FFC000");
			case teldarel.data.VersicherungSollIstVergleich.CUEBERDECKUNG_ABBAUEN:
				return WordGenerator.WTable.GeneratePlaingShading("FF0000");
			case teldarel.data.VersicherungSollIstVergleich.DUNTERDECKUNG_GESCHLOSSEN:
				return WordGenerator.WTable.GeneratePlaingShading("FF0000");
			case teldarel.data.VersicherungSollIstVergleich.ENACHHALTIGE_UEBERDECKUNG_AKZEPTIERT:
				return WordGenerator.WTable.GeneratePlaingShading("CD5C5C");
			case teldarel.data.VersicherungSollIstVergleich.FAKZEPTIERTE_UNTERDECKUNG:
				return WordGenerator.WTable.GeneratePlaingShading("F08080");
			case teldarel.data.VersicherungSollIstVergleich.GNICHT_GEPRUEFT:
				return WordGenerator.WTable.GeneratePlaingShading("FFFFFF");
			// A value outside the seven listed cases throws rather than falling back to a default
			// shading.
			default:
				throw new ArgumentOutOfRangeException(nameof(vergleich), vergleich, "");
			}
		}

		/// <summary>
		/// Gives an explicit text color only for the two cases that share a shading in ToShading.
		/// Every other known value returns null, so no color is supplied to
		/// GenerateRunPropertiesData.
		/// </summary>
		public static DT.Color ToColor(this teldarel.data.VersicherungSollIstVergleich vergleich) {
			switch (vergleich) {
			case teldarel.data.VersicherungSollIstVergleich.AChtSCHUTZ_VERSTAERKEN:
				return null;
			case teldarel.data.VersicherungSollIstVergleich.BDECKUNG_VOLLSTAENDIG_NICHT_GEPRUEFT:
				return null;
			case teldarel.data.VersicherungSollIstVergleich.ENACHHALTIGE_UEBERDECKUNG_AKZEPTIERT:
				return null;
			case teldarel.data.VersicherungSollIstVergleich.FAKZEPTIERTE_UNTERDECKUNG:
				return null;

			case teldarel.data.VersicherungSollIstVergleich.CUEBERDECKUNG_ABBAUEN:
				return new DT.Color { Val = "FFFFFF" };
			case teldarel.data.VersicherungSollIstVergleich.DUNTERDECKUNG_GESCHLOSSEN:
				return new DT.Color { Val = "FFFFFF" };

			case teldarel.data.VersicherungSollIstVergleich.GNICHT_GEPRUEFT:
				return null;
			default:
				throw new ArgumentOutOfRangeException(nameof(vergleich), vergleich, "");
			}
		}

		/// <summary>
		/// Yields the element's Title before its Rows, which makes the title the table's first row.
		/// </summary>
		static IEnumerable<Model.SollUndIstRow> Enumerate(Model.SollUndIstElement element) {
			yield return element.Title;
			foreach (var r in element.Rows)
				yield return r;
		}

		static DT.TableCell[] RenderSollUndIstHeadline(int[] columns, Model.SollUndIstHeadline headline) {
			return headline.Cells.Select((s, i) => {
				DT.TableCellProperties cellProperties = WordGenerator.WTable.GenerateTableCellPropertiesHeadline(columns[i]);
				// The first column is left-aligned and all later columns are centered; data rows
				// follow the same rule.
				DT.ParagraphProperties paragraphProperties = WordGenerator.WTable.GenerateParagraphPropertiesHeadline(i == 0 ? DT.JustificationValues.Left : DT.JustificationValues.Center);
				DT.RunProperties runProperties = WordGenerator.WTable.GenerateRunPropertiesHeadline();
				var para = WordGenerator.WTable.GenerateParagraph(paragraphProperties, WordGenerator.WTable.GenerateRun(runProperties, new DT.Text(s)));
				return WordGenerator.WTable.GenerateTableCell(cellProperties, para);
			}).ToArray();
		}

		static DT.TableCell[] RenderSollUndIstData(int[] columns, Model.SollUndIstData data) {
			// Checks Comparison before any cell is built. ToShading and ToColor are only reached
			// for a fourth cell, so without this check a row with fewer than four cells and an
			// unknown value would pass silently.
			switch (data.Comparison) {
			case teldarel.data.VersicherungSollIstVergleich.AChtSCHUTZ_VERSTAERKEN: break;
			case teldarel.data.VersicherungSollIstVergleich.BDECKUNG_VOLLSTAENDIG_NICHT_GEPRUEFT: break;
			case teldarel.data.VersicherungSollIstVergleich.CUEBERDECKUNG_ABBAUEN: break;
			case teldarel.data.VersicherungSollIstVergleich.DUNTERDECKUNG_GESCHLOSSEN: break;
			case teldarel.data.VersicherungSollIstVergleich.ENACHHALTIGE_UEBERDECKUNG_AKZEPTIERT: break;
			case teldarel.data.VersicherungSollIstVergleich.FAKZEPTIERTE_UNTERDECKUNG: break;
			case teldarel.data.VersicherungSollIstVergleich.GNICHT_GEPRUEFT: break;
			default: throw new ArgumentOutOfRangeException(nameof(data.Comparison), data.Comparison, "");
			}

			return data.Cells.Select((s, i) => {
				DT.Shading shading;
				DT.RunProperties runProperties;
				// Only index 3, the last column, is colored by the comparison. For example, a
				// CUEBERDECKUNG_ABBAUEN row gets that case's shading and an explicit text color in
				// its fourth cell only.
				if (i == 3) {
					shading = ToShading(data.Comparison);
					runProperties = WordGenerator.WTable.GenerateRunPropertiesData(ToColor(data.Comparison));
				} else {
					// Other cells get the same shading that ToShading gives GNICHT_GEPRUEFT and no
					// explicit text color.
					shading = WordGenerator.WTable.GeneratePlaingShading("FFFFFF");
					runProperties = WordGenerator.WTable.GenerateRunPropertiesData(null);
				}
				DT.TableCellProperties cellProperties = WordGenerator.WTable.GenerateTableCellPropertiesData(shading, columns[i]);
				DT.Paragraph para = WordGenerator.WTable.GenerateParagraph(WordGenerator.WTable.GenerateParagraphPropertiesData(i == 0 ? DT.JustificationValues.Left : DT.JustificationValues.Center), WordGenerator.WTable.GenerateRun(runProperties, new DT.Text(s)));
				return WordGenerator.WTable.GenerateTableCell(cellProperties, para);
			}).ToArray();
		}
	}
}
