namespace Evdavik.Graph
{
	/// <summary>Item(key): the double value of a graph object's data item (the form 043's property simulator reads node data by).</summary>
	public static class GraphObjectItemExtension
	{
		public static double Item(this GraphObject obj, string key) => obj[key];
	}
}
