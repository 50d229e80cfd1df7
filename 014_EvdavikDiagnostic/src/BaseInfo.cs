/*
 * Converts an object's public fields and readable, non-indexed public properties into "Name =
 * value" strings by reflection, for the plain-text dumps of the diagnostic sections.
 */
namespace Evdavik.Diagnostic
{
	using System.Collections.Generic;
	using System.Reflection;

	public abstract class BaseInfo
	{
		public static string[] MemberToString(object o)
		{
			List<string> res = new List<string>();
			foreach (var f in o.GetType().GetFields())
			{
				res.Add(string.Format("{0} = {1}",f.Name,f.GetValue(o).ToString()));
			}
			foreach (var f in o.GetType().GetProperties())
			{
				// Indexers are skipped because reading them needs index arguments.
				if (f.CanRead && f.GetIndexParameters().Length==0)
					res.Add(string.Format("{0} = {1}",f.Name,f.GetValue(o,null).ToString()));
			}
			return res.ToArray();
		}
}
}
