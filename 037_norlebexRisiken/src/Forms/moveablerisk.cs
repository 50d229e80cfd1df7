using DDT;
using System.IO;
using System.Xml;
using System.Xml.Serialization;

namespace norlebex.Risiken
{
	/// <summary>
	/// Drag and clipboard payload for a risk (formats "rn.data" and "rn.data.xml"); text
	/// serializes the risk so a copy can be rebuilt from the XML.
	/// </summary>
	public class moveablerisk : IDragData
	{
		protected teldarel.data.Risiko m_risk;

		public moveablerisk(teldarel.data.Risiko r)
		{
			m_risk = r;
		}

		/// <summary>Rebuilds a risk from its XML; DTDs and external resolution are switched off.</summary>
		public moveablerisk(string text)
		{
			var xml = new XmlSerializer(typeof(teldarel.data.Risiko));
			var settings = new XmlReaderSettings { DtdProcessing = DtdProcessing.Prohibit, XmlResolver = null };
			using (var sr = new StringReader(text ?? ""))
			using (XmlReader reader = XmlReader.Create(sr, settings))
				m_risk = xml.Deserialize(reader) as teldarel.data.Risiko;
		}

		public teldarel.data.Risiko risk => m_risk;

		public string text
		{
			get
			{
				var xml = new XmlSerializer(typeof(teldarel.data.Risiko));
				using (var sw = new StringWriter())
				{
					xml.Serialize(sw, m_risk);
					return sw.ToString();
				}
			}
		}
	}
}
