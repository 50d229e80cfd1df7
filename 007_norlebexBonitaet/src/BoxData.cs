/*
 * Holds one pairing of an integer key with a text value as two independent settable properties,
 * starting at zero and null until they are assigned.
 */
using System;
using Evdavik.Render;
using Evdavik.Elements.Table;
using Evdavik.Documents;
using Evdavik.Algebra;
using norlebex.uprofil.data;
using teldarel.data;
using teldarel.commands;
using Evdavik.Properties;
using norlebex.uprofil;
using Evdavik.Key;
using Evdavik.Elements.Diagram;
using Evdavik;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Aggr;
using Evdavik.Services;
using Evdavik.Formatting;
using static teldarel.data.JAConfig;
using teldarel.MJPlanung;

namespace norlebex.Bonitaet
{
	public class BoxData
	{
		public int key
		{ get; set; }
		public String value
		{ get; set; }
	}

}
