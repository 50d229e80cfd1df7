/*
 * Names a bracket shape and, as flags, which sides carry one; both is 3.
 */
using System;

using System.Xml.Serialization;

namespace Evdavik.FlowLayoutDoc {
	public enum BracketMode {
		round,
		square,
		curly,
		angle
	}

	[Flags]
	public enum BracketSide {
		left = 1,
		right = 2,
		both = left | right
	}
} // Evdavik.FlowLayoutDoc
