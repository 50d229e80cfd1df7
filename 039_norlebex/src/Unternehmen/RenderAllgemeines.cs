/*
 * Builds a two-column table of a company's general profile and draws it to the layout's graphics.
 * SetDocument wraps the document's general data and staff list. RenderTable then adds a header
 * row, label/value rows, an optional size-group row and an optional staff section, then styles,
 * sizes and draws the table.
 */
using System;

using Evdavik;
using Evdavik.Documents;
using Evdavik.Render;
using Evdavik.Elements.Table;

//using norlebex.UPR;
using teldarel.data;
using teldarel.common;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Services;


namespace norlebex.Unternehmen {
	/// <summary>
	/// Zusammenfassung für Allgemeines.
	/// </summary>
	[ReportAttribute("Allgemeines","Allgemeines (Unternehmensprofil")]
	public class RenderAllgemeines : TableRenderInfo, IRenderDocument
	{
		protected FastWrap<Mitarbeiter>		m_Mitarbeiter;
		protected FastWrap<Allgemeines>		m_Allg;
	    public RenderAllgemeines()
		{
		}

		/// <summary>
		/// Adds one label/value row. Null content becomes empty and is trimmed, so blank or
		/// whitespace-only fields show as empty cells.
		/// </summary>
		private void RenderLine( TableDef table, string name, string content )
		{
			if ( content == null )
				content = String.Empty;
			content = content.Trim();
			TableRow r;
			r = table.AddRow();
			r.AddCell( name, false );
			r.AddCell( content, false );
		}
		

		public override void RenderTable(RenderLayoutArgs r)
		{
			// Without a prior SetDocument call there is no data to render.
			if (m_Allg == null)
				throw new ArgumentNullException("RenderAllgemeines-doc");

			table = new TableDef();

			ILocalizeString t = _CentralServices.Translator(Central.Instance);
			TableRow row = table.AddRow(new TableRow());
			row.CopyProperties(TableStyles.Header);
			row.AddCell(t["Allg.Node"]).colspan = 2;
			row.isheader = true;

			Allgemeines doc = m_Allg.Content;
	
			RenderLine( table, t["Allg.Firma"],				doc.firma					);
			RenderLine( table, t["Allg.Branche"],			AllgExtension.bkz.title(doc.branchenindex)	);

			// The size-group row appears only when groesse is below 4. If the lookup finds no
			// group, an empty cell keeps the row two cells wide.
			if (doc.groesse < 4)
			{
				row = table.AddRow();
				row.AddCell(t["Allg.Branche.Gruppe"]);
				
				Branchengroesse g = AllgExtension.bkz.groesse(doc.groesse);
				if (g != null)
					row.AddCell(g.name);
				else
					row.AddCell();
			}

			RenderLine( table, t["Allg.Strasse"],   		doc.strasse			);
			RenderLine( table, t["Allg.PLZ"],				doc.plz				);
			RenderLine( table, t["Allg.Ort"],				doc.ort				);
			RenderLine( table, t["Allg.Telefon"],			doc.tel				);
			RenderLine( table, t["Allg.Fax"],				doc.fax				);
			RenderLine( table, t["Allg.email"],				doc.email			);
			RenderLine( table, t["Allg.Homepage"],			doc.homepage		);
			RenderLine( table, t["Allg.Comment"],			doc.bemerkung		);

			// The staff section is added only when the name list has entries. Each name spans both
			// columns.
			if (m_Mitarbeiter.Content != null && m_Mitarbeiter.Content.NameList.Length > 0)
			{
				row = table.AddRow(new TableRow());
				row.CopyProperties(TableStyles.Header);
				row.AddCell(t["Allg.MA.Heading"]).colspan = 2;
				row.isheader = true;

				foreach( string name in m_Mitarbeiter.Content.NameList )
					table.AddRow().AddCell(name).colspan = 2;

			}

			TableStyles.DefaultTableFrame( table );
			table.KeepAllTogether();
			// The label column is capped at 120, and the value column gets the remaining page
			// width. For example, a pagewidth of 500 gives a maxwidth of 380. The checked cast
			// throws if the rounded value exceeds int range.
			table.Columns[0].maxwidth = 120;
			table.Columns[1].minwidth = 40;
			table.Columns[1].maxwidth = checked((int)Math.Round((r.pagewidth-120)));
			table.Render(r.g);
		}

		/// <summary>
		/// Must run before RenderTable, which reads both wrapped parts.
		/// </summary>
		public void SetDocument(IDocument doc)
		{
			m_Mitarbeiter = Evdavik.Aggr.Allg.MITARBEITER.Wrap(doc);
			m_Allg = teldarel.data.UP.Allgemeines.Wrap(doc);
		}
	}

}
