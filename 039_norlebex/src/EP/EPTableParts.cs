using System;
using System.Drawing;
using System.IO;
using System.Xml.Serialization;
using Evdavik;
using Evdavik.Services;
using Perspektive = teldarel.data.erfolgspotentiale.definition.Perspektive;

namespace norlebex.EP.Edit
{
	/// <summary>Row of an EP page table; AutoSubBorder &gt; 0 draws a thin line below the row.</summary>
	public class TableRow : Evdavik.Elements.Table.TableRow
	{
		public int AutoSubBorder { get; set; }
		public override Pen BottomFrame => AutoSubBorder > 0 ? Pens.LightGray : base.BottomFrame;
	}

	/// <summary>Cell of an EP page table showing a content: a styled text or an answer graph.</summary>
	public class TableCell : Evdavik.Elements.Table.TableCell
	{
		object m_content;

		public TableCell(Evdavik.Elements.Table.TableRow row) { }

		/// <summary>Takes a click on the cell: the click's x as a share of the text's width (0 at its start, 1 at its end).</summary>
		public Action<float> Click { get; set; }

		public object Content
		{
			get { return m_content; }
			set
			{
				m_content = value;
				if (value is Evdavik.Render.PlainText p)
				{
					text = p.Text;
					if (!p.TextColor.IsEmpty) textcolor = p.TextColor;
				}
				else text = value?.ToString();
			}
		}
	}

}

namespace norlebex.EP
{
	/// <summary>Puts an answer graph (see EPNodeEdit.probegraph) into a table cell.</summary>
	public static class PrintableDiagramRenderInfo
	{
		public static object Create(object graph) => graph;
	}

	/// <summary>
	/// Explaining texts of the success-potential pages (catalogue element "eperpscktxt"): one for
	/// the overview and one per perspective.
	/// </summary>
	[XmlRoot("EPChecklist")]
	public class ErfolgspotentialeChecklist
	{
		public class PerspektiveText
		{
			[XmlAttribute] public string nr { get; set; }
			[XmlText] public string text { get; set; }
		}

		[XmlElement("overview")] public string overview { get; set; }
		[XmlElement("perspektive")] public PerspektiveText[] perspektiven { get; set; } = new PerspektiveText[0];

		public string ErfolgspotentialeText() => overview;

		public string PerspektivenText(Perspektive p)
		{
			foreach (var t in perspektiven ?? new PerspektiveText[0])
				if (t.nr == p?.nr) return t.text;
			return null;
		}
	}

	public static class EPCentralExtension
	{
		/// <summary>
		/// A text template: the catalogue entry key if present, else the file of that name next to
		/// the program (folder Templates); throws when neither exists.
		/// </summary>
		public static string LoadTemplate(this Central central, string key, string file)
		{
			string s = null;
			try { s = central.Catalog()?.Get<string>(key); } catch (Exception) { }
			if (!string.IsNullOrEmpty(s)) return s;
			var path = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Templates", file);
			return File.ReadAllText(path);
		}
	}
}

namespace Evdavik.Render
{
	/// <summary>A text with font and colour as the content of a table cell.</summary>
	public class PlainText
	{
		public string Text { get; set; }
		public System.Drawing.Font Font { get; set; }
		public System.Drawing.Color TextColor { get; set; }
	}
}
