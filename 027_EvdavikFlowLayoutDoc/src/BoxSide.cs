/*
 * Packs frame sides (all = 15), a double-line bit of 32 and a dash style from 0x0100 up into one
 * flags value.
 */
using System;

using System.Xml.Serialization;

namespace Evdavik.FlowLayoutDoc {
	[Flags]
	public enum BoxSide {
		singleline = 0,
		none = 0,
		left = 1,
		top = 2,
		right = 4,
		bottom = 8,
		all = left | top | right | bottom,

		doubleline = 32,

		Solid = 0x0000,			// ––––––
		Dash = 0x0100,			// – – – – – –
		Dot = 0x0200,			// . . . . . . . .
		DashDot = 0x0300,		// – . – . – . –
		DashDotDot = 0x0400,	// – . . – . . – . .
	}
} // namespace Evdavik.FlowLayoutDoc
