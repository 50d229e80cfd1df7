using System.Xml.Serialization;
namespace Evdavik.Styles
{
	/// <summary>
	/// Marks a property as a fixed style of a style class
	/// </summary>
	public class StyleAttribute : XmlIgnoreAttribute
	{
		/// <summary>
		/// Element name used in XML, the property name if empty
		/// </summary>
		public string XmlName { get; set; }
	}
}
