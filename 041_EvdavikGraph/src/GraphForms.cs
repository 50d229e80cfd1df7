/*
 * Name-to-form dictionary whose keys match case-insensitively under the invariant culture.
 */
using System.Collections.Generic;
using System;

namespace Evdavik.Graph
{
public class GraphForms : Dictionary<string, IGraphForm>
{
	public GraphForms() : base(StringComparer.InvariantCultureIgnoreCase)
	{
	}
}
}
