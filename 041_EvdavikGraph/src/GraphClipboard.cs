/*
 * Wraps selected graph objects and writes them as XML text into a Windows Forms data object. The
 * empty constructor lets XmlSerializer create instances.
 */
using System.ComponentModel;
using System.IO;
using System.Xml.Serialization;
using System.Windows.Forms;

namespace Evdavik.Graph
{
// Generic class for serialization of arbitrary selected objects
[XmlInclude(typeof(NodeObj))]
[XmlInclude(typeof(EdgeObj))]
public class GraphClipboard
{
	/// <summary>
	/// The XmlInclude attributes let NodeObj and EdgeObj elements of this base-typed array
	/// serialize.
	/// </summary>
	public GraphObject[] list;
	
	public GraphClipboard()
	{
	}

	public GraphClipboard(GraphObject[] list)
	{
		this.list = list;
	}
	
	public void ToClipboard(DataObject db)
	{
		StringWriter s = new StringWriter();
		XmlSerializer ser = new XmlSerializer(typeof(GraphClipboard));
		ser.Serialize(s, this);
		db.SetText(s.ToString());
	}
}


}
