/*
 * Abstract base for tables that list annual statement lines from the JA configuration. The
 * constructors collect the flattened report lines: GuV then Bilanz, chosen by flags, or an
 * explicit line array. CreateContent writes a title row, one row per visible line through
 * RenderReport, and then any subclass rows from AdditionalRows. Rows for template entries that
 * cannot be written and are not headers get a yellow background.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;

using Evdavik;
using teldarel.data;
using Evdavik.Elements.Table;
using Evdavik.Render;
//using Evdavik.Forms;
using Evdavik.BaseCtrl;
using Evdavik.Properties;
using teldarel.MJPlanung;
using Evdavik.Services;
using Evdavik.Documents;
using JAConfig = teldarel.data.JAConfig;

namespace norlebex.uprofil
{
	public abstract class RenderJahresabschluss : RenderJahresabschluesse
	{
		protected List<JAConfig.ReportLine> m_ReportLines;
		protected List<int> m_verticallines;
		public RenderJahresabschluss (bool ShowGuV, bool ShowBilanz)
			: base (null)
		{
			m_verticallines = new List<int> ();
			m_ReportLines = new List<JAConfig.ReportLine> ();
			var jaconfig = Central.Instance.Catalog().JAConfig ();
			// GuV lines are added before Bilanz lines, which sets the row order; a missing report
			// key skips that block.
			if (ShowGuV && jaconfig.Reports.ContainsKey ("GuV")) {
				var lines = jaconfig.Reports ["GuV"].lines;
				for (int i = 0; i < lines.Length; i++)
					m_ReportLines.AddRange (lines [i].FlatChilds);
			}
			if (ShowBilanz && jaconfig.Reports.ContainsKey ("Bilanz")) {
				var lines = jaconfig.Reports ["Bilanz"].lines;
				for (int i = 0; i < lines.Length; i++)
					m_ReportLines.AddRange (lines [i].FlatChilds);
			}

			// Delta columns are off unless a subclass turns them on after construction.
			WithDelta = false;
		}
		public RenderJahresabschluss ()
			: this (true, true)
		{
		}

		/// <summary>
		/// A null array yields an empty table body.
		/// </summary>
		public RenderJahresabschluss (JAConfig.ReportLine[] lines)
			: base (null)
		{
			m_verticallines = new List<int> ();
			m_ReportLines = new List<JAConfig.ReportLine> ();
			if (lines != null) {
				for (int i = 0; i < lines.Length; i++)
					m_ReportLines.AddRange (lines [i].FlatChilds);
			}
			WithDelta = false;
		}

		/// <summary>
		/// Hook for subclasses to append rows after the report lines.
		/// </summary>
		protected virtual void AdditionalRows (TableDef table)
		{
		}

		public void AddVerticalLine (int leftofcolumn)
		{
			m_verticallines.Add (leftofcolumn);
		}

		public void ClearVerticalLines ()
		{
			m_verticallines.Clear ();
		}

		protected override void OnRowCustom (TableRow row, JAConfig.ReportLine kl, PropertyTemplate template)
		{
			var pt = template.GetTemplate (kl.formatcontent1);
			if (pt != null) {
				// Rows whose template entry is read-only are highlighted, except header-style
				// lines matched without regard to case; lines with no template entry keep the
				// default look.
				if (!pt.Writeable & !string.Equals (kl.style, "Header", StringComparison.OrdinalIgnoreCase)) {
					row.brush = Brushes.LemonChiffon;
				}
			}
		}

		public virtual void RenderReport ()
		{
			var st = (PropertyTemplate)Central.Instance.GlobalTemplates ().isttemplate.SourceTemplate;
			if (m_ReportLines != null) {
				// Hidden lines are skipped, and a failing row is reported to the error handler
				// without stopping the remaining rows.
				foreach (var kl in m_ReportLines) {
					if (kl.hidden == false) {
						try {
							AddRow (kl, st);
						} catch (Exception ex) {
							Central.Instance.ErrorHandler ().ReportError (ex);
						}
					}
				}
			}
		}

		protected override void CreateContent ()
		{
			// the table and its span (one label column, one per statement, a delta column when WithDelta is set) come from RenderTable;
			// the first row names each statement's column (its bezeichnung: the year, or the date and version)
			AddTitleRow (new JAConfig.ReportLine (null, " "), (PropertyTemplate)Central.Instance.GlobalTemplates ().isttemplate.SourceTemplate);
			RenderReport ();
			AdditionalRows (table);
		}
	}
}
