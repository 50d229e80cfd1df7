using System.Collections.Generic;
using System.Linq;
using Evdavik.Documents;
using Evdavik.Formatting;
using Evdavik.Services;
using Evdavik.Framework.Simulation;

namespace Evdavik.Aggr
{
	/// <summary>
	/// Document members of the general company data (039 AllgExtension registers them): the
	/// currency (as number format and as editable currency), the employees and the culture
	/// (labels and number formats of the positions, computed from the currency).
	/// </summary>
	public static class Allg
	{
		public static DocMbr<INumberConvertible<double>> CURRENCY = "currency";
		public static DocMbr<teldarel.common.currency> CURRENCYChangable = "currency";
		public static DocMbr<teldarel.common.Mitarbeiter> MITARBEITER = "Mitarbeiter";
		public static DocMbr<IResultPositionLabel> CULTURE = "Culture";
	}

	/// <summary>
	/// Position labels in the current language and number formats from the document's currency:
	/// percent positions are shown in percent, all others in the currency.
	/// </summary>
	public class CulturePositionLabel : IResultPositionLabel
	{
		readonly INumberConvertible<double> m_currency;

		public CulturePositionLabel(INumberConvertible<double> currency)
		{
			m_currency = currency ?? teldarel.common.currency.unitless;
		}

		/// <summary>Display label of a position (e.g. "EBIT"); the name itself when no translation exists.</summary>
		public static string GetLabel(string position)
		{
			var s = Central.Instance?.Translator()?[position];
			return string.IsNullOrEmpty(s) ? position : s;
		}

		/// <summary>Number style of a plan position from its template ("format" attribute); currency for unknown positions.</summary>
		public static numberstyle MemberFormat(string member)
		{
			var t = Central.Instance?.GlobalTemplates()?.plantemplate?.GetTemplate(member);
			return t == null ? numberstyle.currency : t.NumberStyleFormat();
		}

		public string PositionLabel(string name, FormatGrading grading) => GetLabel(name);

		public numberstyle PositionStyle(string name) => MemberFormat(name);

		public INumberFormat<double> PositionFormatter(string name, FormatGrading grading)
		{
			switch (PositionStyle(name))
			{
				case numberstyle.percent: return teldarel.common.currency.percentonedigit;
				case numberstyle.unitless: return teldarel.common.currency.unitless;
				default: return m_currency;
			}
		}

		public IEnumerable<IDisplayPosition> SuggestedStructure() => Enumerable.Empty<IDisplayPosition>();
	}
}

namespace Evdavik.Services
{
	public static partial class _AggrServicesExtension
	{
		/// <summary>Labels and number formats of the positions of this document.</summary>
		public static IResultPositionLabel Culture(this IReadonlyDoc doc) => doc.Get(Evdavik.Aggr.Allg.CULTURE);

		/// <summary>The document's currency as number format.</summary>
		public static INumberConvertible<double> Currency(this IReadonlyDoc doc) => doc.Get(Evdavik.Aggr.Allg.CURRENCY);

		/// <summary>The services (translator, catalogues ...) the document works with.</summary>
		public static Evdavik.Central Central(this IReadonlyDoc doc) => Evdavik.Central.Instance;
	}
}
