/*
 * A 5x5 table of strings kept as one semicolon-separated XML text.
 */
namespace teldarel.data
{
	using System;
	using System.IO;
	using System.Xml.Serialization;

	public class ShowMatrix
	{
		[XmlIgnore]
		protected string[] values;

		[XmlText]
		public string AllInOne
		{
			get { return values == null ? string.Empty : string.Join(";", values); }
			set
			{
				// The input must split into exactly 25 entries, or an IOException is thrown; each
				// entry is trimmed. The getter joins them back with ';'.
				values = value.Trim().Split(';');

				if (values.Length != 25)
					throw new IOException("ShowMatrix hat nicht 25 Werte");
				for (int i = 0; i < values.Length; i++)
					values[i] = values[i].Trim();
			}
		}

		// line und column aus [1..5, 1..5]
		public string this[int line, int column]
		{
			// Both indices are 1-based: (2,3) maps to index 7.
			get { return values[(line - 1) * 5 + column - 1]; }
		}
	}
}
