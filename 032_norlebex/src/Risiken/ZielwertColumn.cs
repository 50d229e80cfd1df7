/*
 * Supplies a table column whose header shows the title, the formatted Grenzwert and PeriodLabel on
 * three lines; content cells hold the given text.
 */
namespace norlebex.Risiken
{
	using System;
	using Evdavik.Elements.Table;
	using Evdavik.Formatting;

	/// <summary>
	/// Summary description for ZielwertColumn.
	/// </summary>
	public class ZielwertColumn : ZColumn
	{
		string title;
		INumberFormat<double> formatstring;

		public ZielwertColumn(string title, INumberFormat<double> formatstring)
		{
			this.title = title ?? throw new ArgumentNullException(nameof(title));
			this.formatstring = formatstring ?? throw new ArgumentNullException(nameof(formatstring));
		}

		public double Grenzwert { get; set; }

		public string Zielposition { get; set; }

		public int Period { get; set; }

		public string PeriodLabel { get; set; }

		/// <summary>
		/// Grenzwert and PeriodLabel are read only when Title is called, so they must be set
		/// before.
		/// </summary>
		public override TableCell Title() => new TableCell(title + "\r\n" + formatstring.Format(Grenzwert, false) + "\r\n" + PeriodLabel, false);

		public override TableCell Content(string value) => new TableCell(value, false);
	}
}
