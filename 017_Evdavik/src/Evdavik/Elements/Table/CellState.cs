/*
 * Marks a table cell as focused, selected, or both together.
 */
using System;

namespace Evdavik.Elements.Table
{
	[Flags]
	public enum CellState{focused=1,selected=2}
	
}
