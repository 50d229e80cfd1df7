using System;
using System.Windows.Forms;

using Evdavik.Elements.Table;



namespace Evdavik.Elements.Table
{
	public delegate void CountChangedHandler();
	/// <summary>
	/// Checkes whether a new cell value is valid
	/// </summary>
	public delegate bool validator(Object cellvalue);
}
