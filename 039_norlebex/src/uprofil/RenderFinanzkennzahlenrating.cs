/*
 * Builds a rating table from the IFinanzrating, labels and title stored by SetData, so SetData has
 * to come before rendering. Each RenderTable call discards the old TableDef and rebuilds it. The
 * rebuilt table has a header, one row per rated ratio with the cells chosen by the Content flags,
 * and a closing row with the overall rating.
 */
using System.Drawing;
using Evdavik.Elements.Table;
using Evdavik.Formatting;
using Evdavik.Render;
using teldarel.data;
using ContentDisplay = norlebex.uprofil.ReportSingleFinanzkennzahlenratingNode.ContentDisplay;

namespace norlebex.uprofil
{
	/// <summary>
	/// Table of the financial-ratio rating of one statement: one row per rated ratio with the
	/// columns chosen in Content (grade 1..5, value, traffic light, trend arrow against the previous
	/// year) and the overall rating below.
	/// </summary>
	public class RenderFinanzkennzahlenrating : TableRenderInfo
	{
		IFinanzrating m_rating;
		IResultPositionLabel m_labels;
		string m_title;

		/// <summary>
		/// By default only the value and grade columns are shown.
		/// </summary>
		public ContentDisplay Content { get; set; } = ContentDisplay.ABC | ContentDisplay.Wert;

		public void SetData(IFinanzrating rating, IResultPositionLabel labels, string title)
		{
			m_rating = rating;
			m_labels = labels;
			m_title = title;
		}

		public override void RenderTable(RenderLayoutArgs r)
		{
			table = new TableDef();
			// Without a rating, an empty table is rendered and nothing else.
			if (m_rating == null) { table.Render(r.g); return; }
			var head = table.AddRow();
			head.CopyProperties(TableStyles.Header);
			head.AddCell(string.IsNullOrEmpty(m_title) ? m_rating.Bezeichnung() : m_title + " " + m_rating.Bezeichnung(), false);
			// The header adds one cell per flag in the order Wert, ABC, Ampel, Pfeil, the same
			// order each ratio row uses, so the columns line up.
			if (Content.HasFlag(ContentDisplay.Wert)) head.AddCell(string.Empty, false);
			if (Content.HasFlag(ContentDisplay.ABC)) head.AddCell("Rating", false);
			if (Content.HasFlag(ContentDisplay.Ampel)) head.AddCell(string.Empty, false);
			if (Content.HasFlag(ContentDisplay.Pfeil)) head.AddCell(string.Empty, false);

			var bewertungen = MehrjahresFinanzrating.Bewertungen(m_rating);
			// Missing ratios or values fall back to empty arrays. With no ratios only the header
			// and total rows remain, and a ratio without a value at its index shows "-".
			var kennzahlen = m_rating.RatingKennzahlen()?.kennzahlen ?? new RatingKennzahl[0];
			var werte = m_rating.Finanzkennzahlen() ?? new double[0];
			for (int i = 0; i < kennzahlen.Length; i++)
			{
				var k = kennzahlen[i];
				var row = table.AddRow();
				row.AddCell(m_labels?.PositionLabel(k.member, FormatGrading.Standard) ?? k.member, false);
				var value = i < werte.Length ? werte[i] : double.NaN;
				// Values and assessments are matched to ratios by index alone.
				var rb = bewertungen != null && i < bewertungen.Length ? bewertungen[i] : null;
				if (Content.HasFlag(ContentDisplay.Wert))
				{
					var f = m_labels?.PositionFormatter(k.member, FormatGrading.Standard);
					row.AddCell(double.IsNaN(value) ? "-" : (f != null ? f.Format(value) : value.ToString("0.##")), true);
				}
				// The grade is rating()+1 clamped to 1..5. For example, 2.4 gives "3.4", 4.7 gives
				// "5.0" and -0.5 gives "1.0".
				if (Content.HasFlag(ContentDisplay.ABC)) row.AddCell(rb == null || double.IsNaN(rb.rating()) ? "-" : System.Math.Max(System.Math.Min(rb.rating() + 1, 5), 1).ToString("0.0"), true);
				if (Content.HasFlag(ContentDisplay.Ampel))
				{
					var c = row.AddCell(rb == null ? string.Empty : "●", false);
					if (rb != null) c.textcolor = AmpelColor(MehrjahresFinanzrating.Ampel(rb).ToString());
				}
				if (Content.HasFlag(ContentDisplay.Pfeil)) row.AddCell(rb == null ? string.Empty : Pfeil(MehrjahresFinanzrating.Pfeil(rb)), false);
			}
			var total = table.AddRow();
			total.CopyProperties(TableStyles.Title);
			// The total row has only two cells, so the overall rating sits in the second column
			// whatever that column shows above.
			total.AddCell("Finanzrating", false);
			var rating = m_rating.Rating();
			total.AddCell(double.IsNaN(rating) ? "-" : rating.ToString("0.0"), true);
			TableStyles.DefaultTableFrame(table);
			table.Render(r.g);
		}

		static Color AmpelColor(string light)
		{
			// The light's text decides the colour by a case-insensitive substring match in English
			// or German; any other name is green.
			var l = light.ToLowerInvariant();
			return l.Contains("red") || l.Contains("rot") ? Color.Red : l.Contains("yellow") || l.Contains("gelb") ? Color.Orange : Color.Green;
		}

		/// <summary>Trend as arrow: up, flat or down by the sign of the change.</summary>
		static string Pfeil(float trend) => trend > 0 ? "↑" : trend < 0 ? "↓" : "→";
	}
}
