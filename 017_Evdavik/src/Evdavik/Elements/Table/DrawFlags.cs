/*
 * Selects which cell layers to draw; all combines background, content and frame.
 */
using System;

namespace Evdavik.Elements.Table
{
	[Flags]
	public enum DrawFlags{none=0,background=1,content=2,frame=4,all=7}
	
}
