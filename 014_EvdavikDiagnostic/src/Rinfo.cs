/*
 * Copies the current region's currency symbol, display and English names and metric flag into
 * public fields, and prints them with BaseInfo's reflection dump.
 */
namespace Evdavik.Diagnostic
{
	public class Rinfo: BaseInfo
	{
		public string CurrencySymbol;
		public string DisplayName;
		public string EnglishName;
		public bool IsMetric;
	
		public void LoadCurrent()
		{
			this.CurrencySymbol = System.Globalization.RegionInfo.CurrentRegion.CurrencySymbol;
			this.DisplayName = System.Globalization.RegionInfo.CurrentRegion.DisplayName;
			this.EnglishName = System.Globalization.RegionInfo.CurrentRegion.EnglishName;
			this.IsMetric = System.Globalization.RegionInfo.CurrentRegion.IsMetric;
		}
		/// <summary>
		/// Gives one "Name = value" line per public field, joined with CRLF; the class declares no
		/// properties of its own.
		/// </summary>
		public override string ToString()
		{
			return string.Join("\r\n",BaseInfo.MemberToString(this));
		}
	}
}
