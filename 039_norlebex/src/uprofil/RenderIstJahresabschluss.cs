namespace norlebex.uprofil
{
	/// <summary>
	/// Report table of the actual annual statements: the configured GuV and/or balance-sheet lines,
	/// one column per statement of the JDoc given to SetData.
	/// </summary>
	public class RenderIstJahresabschluss : RenderJahresabschluss
	{
		public RenderIstJahresabschluss() : this(true, true) { }
		public RenderIstJahresabschluss(bool ShowGuV, bool ShowBilanz) : base(ShowGuV, ShowBilanz) { }

		/// <summary>With the given report lines instead of the configured GuV/balance sheet (026 rating tables).</summary>
		public RenderIstJahresabschluss(teldarel.data.JAConfig.ReportLine[] lines) : base(lines) { }

		/// <summary>Heading of the table (e.g. "Ist-GuV"), given as the paragraph title.</summary>
		public string title { get; set; }
		public override string ParagraphTitle => title;
	}
}
