namespace HistChart
{
	/// <summary>Tag of Int&lt;BeforeCut&gt;: a cluster index of the whole frequency table, before the X cut is applied.</summary>
	public sealed class BeforeCut
	{
		private BeforeCut() { }
	}
}
