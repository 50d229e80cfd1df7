/*
 * Drag payload for a folder, built either from the folder object or from its XML text, which text
 * produces with XmlSerializer.
 */
using DDT;
using System.Xml;
using System.IO;
using System.Xml.Serialization;

namespace norlebex.Risiken.Forms
{
	public class moveablefeld : IDragData
	{
		protected RiskFolder m_feld = null;

		public moveablefeld(string text)
		{
			XmlSerializer xml = new XmlSerializer(typeof(RiskFolder));
			StringReader sr = new StringReader(text);
			XmlReaderSettings settings = new XmlReaderSettings();
			// DTD processing is prohibited and no resolver is set, so the XML cannot pull in
			// external entities.
			settings.DtdProcessing = DtdProcessing.Prohibit;
			settings.XmlResolver = null;
			using (XmlReader reader = XmlReader.Create(sr, settings))
			{
				m_feld = xml.Deserialize(reader) as RiskFolder;
			}
			sr.Close();
		}

		public moveablefeld(RiskFolder r)
		{
			m_feld = r;
		}

		public RiskFolder feld
		{
			get { return m_feld; }
		}

		public string text
		{
			get
			{
				XmlSerializer xml = new XmlSerializer(typeof(RiskFolder));
				StringWriter sw = new StringWriter();
				xml.Serialize(sw, m_feld);
				sw.Flush();
				sw.Close();
				return sw.ToString();
			}
		}

		
	}
}
