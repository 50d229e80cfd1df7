/*
 * A named XML grid of lines and cells, read by row index and then column index.
 */
namespace teldarel.data
{
	using System.Xml.Serialization;

	public class RatingMatrix
	{
		[XmlElement("Line")]
		public Line[] lines;

		[XmlAttribute]
		public string name;

		public Cell this[int row, int column]
		{
			get { return lines[row].cells[column]; }
		}
	}
}
