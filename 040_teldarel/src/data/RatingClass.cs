/*
 * An XML-serialised entry of a rating scale: a bound, the rating label that goes with it, and a
 * comment.
 */
namespace teldarel.data
{
	using System.Diagnostics;
	using System.Xml.Serialization;

	[DebuggerDisplay("<{lowerthan}={rating}")]
	public class RatingClass
	{
		[XmlAttribute]
		public string comment;
		[XmlAttribute]
		public double lowerthan;
		[XmlAttribute]
		public string rating;

		public RatingClass()
		{
		}

	}
}
