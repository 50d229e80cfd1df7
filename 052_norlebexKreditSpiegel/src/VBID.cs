/*
 * Plain holder pairing an ID string with a display label.
 */
using Evdavik.Algebra;
using norlebex.Divers;

namespace norlebex.KreditSpiegel
{
	public class VBID
	{
		public string ID { get; set; }
		public string Label { get; set; }
		public VBID () {}
	}
}
