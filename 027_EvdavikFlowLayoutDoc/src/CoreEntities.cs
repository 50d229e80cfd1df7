using System.Xml.Serialization;

namespace Evdavik.FlowLayoutDoc {
	public enum SizeMode {
		/// <summary>
		/// compact and symmetric choose how the T2 boxes are sized.
		/// </summary>
		compact,	// T2 boxes are approximately squared
		symmetric	// T2 boxes have same size
	}

	public enum LineAlignment {
		Top,
		Center,
		Base,
		Bottom,
		Auto,	// no own alignment (NaN)
	}

	public enum MajusculeMode {
		simple,	    // symbole is over element
		full,	    // symbole is top adjusted with element
		right,	    // symbole is top right adjusted with element
		lower,	    // symbole is lower
    lowerright,   // symbole is right bottom adjusted with element
	}

	public enum PrefixMode {
		suffix,
		prefix,
		Leading = suffix, Default = suffix, SuperscriptInLine = suffix,	// scripts after the base
	}

} // Evdavik.FlowLayoutDoc
