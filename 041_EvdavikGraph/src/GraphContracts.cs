using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Serialization;
using Evdavik.Boxes;
using Evdavik.StyleEditor;
using Evdavik.Styles;
using Evdavik.Tools;

namespace Evdavik.Graph
{
	using Matrix = System.Drawing.Drawing2D.Matrix;

	/// <summary>A control (or view) that shows graph objects and must repaint where they change.</summary>
	public interface IInvalidatable
	{
		Control Control { get; }
		float Zoom { get; }
		/// <summary>Document to control coordinates.</summary>
		Matrix Transform { get; }
	}

	/// <summary>Something painted in a drawing pass.</summary>
	public interface IDrawable
	{
		void Draw(DrawInfo di);
	}

	/// <summary>A pen that draws lines itself (striped, animated ...), used instead of the shape's pen.</summary>
	public interface IPrivatePen
	{
		void DrawLine(Graphics g, PointF[] points);
		void DrawCurve(Graphics g, PointF[] points);
	}

	/// <summary>A property page for the selected graph object.</summary>
	public interface IGraphForm
	{
		string PageName { get; }
		void OnCultureChanged();
	}

	/// <summary>The parts of a graph object a hit test looks for.</summary>
	[Flags]
	public enum HitAreas
	{
		None = 0,
		FillArea = 0x1,
		Anchor = 0x2,
		Drag = 0x4,
		Appendix = 0x8,
		Default = FillArea | Drag | Appendix,
	}

	public enum SelectMode { replace, add, remove, toggle }

	public enum ToolType { Pointer, Rect, Line, Zoom, Separator }

	public delegate void SelectionChangedDelegate(ISelectedCollection sender, object[] objects);
	public delegate void AddRemoveHandler(GraphLayer sender, GraphObject item);

	/// <summary>A collection whose selection can be watched.</summary>
	public interface ISelectableCollection
	{
		event SelectionChangedDelegate SelectionChanged;
		void Select(object obj, SelectMode mode);
		void UnSelectAll(bool notify);
	}

	/// <summary>A collection that has selected items.</summary>
	public interface ISelectedCollection
	{
		object[] SelectedItems { get; }
	}

	/// <summary>Finds a species by name.</summary>
	public interface ISpeciesProvider
	{
		GraphSpecies this[string name] { get; }
	}

	/// <summary>The node and edge species of a template, read from XML (root "Species", one "Species" element each).</summary>
	[XmlRoot("Species")]
	public class SpeciesConfig : ISpeciesProvider
	{
		[XmlIgnore]
		public Dictionary<string, GraphSpecies> species = new Dictionary<string, GraphSpecies>(StringComparer.InvariantCultureIgnoreCase);

		[XmlElement("Species")]
		public GraphSpecies[] Items
		{
			get => species.Values.ToArray();
			set
			{
				species.Clear();
				if (value != null) foreach (GraphSpecies s in value) species[s.Name] = s;
			}
		}

		public GraphSpecies this[string name] => species.TryGetValue(name, out GraphSpecies s) ? s : null;

		public void Add(GraphSpecies s, ShapeTemplate template)
		{
			species[s.Name] = s;
			s.AfterLoad(template);
		}

		public static SpeciesConfig Load(TextReader reader, ShapeTemplate template)
		{
			var res = (SpeciesConfig)new XmlSerializer(typeof(SpeciesConfig)).Deserialize(reader);
			foreach (GraphSpecies s in res.species.Values) s.AfterLoad(template);
			return res;
		}
	}

	/// <summary>
	/// Everything a graph editor draws with: node and edge shapes by name, the style sheet, the species, the data
	/// templates and input forms, and the tool definitions. Subclasses load their own; this base holds all shapes
	/// of this library, an empty style sheet and no species.
	/// </summary>
	public class ShapeTemplate
	{
		public Dictionary<string, NodeShape> nodeshapes;
		public Dictionary<string, EdgeShape> edgeshapes;
		public IStyleClassCollection styles;
		public SpeciesConfig species;
		public TemplateConfig config;
		public ToolDefinition tools;

		public ShapeTemplate()
		{
			nodeshapes = new Dictionary<string, NodeShape>(StringComparer.InvariantCultureIgnoreCase);
			foreach (NodeShape s in new NodeShape[] { new RectangleShape(), new RoundRectangleShape(), new EllipseShape(), new CylinderShape(), new CaroShape(),
				new TriangleTipUpShape(), new TriangleTipDownShape(), new TipLeftRectShape(), new TipRightRectShape(), new TipUpRectShape(), new TipDownRectShape(),
				new RightArrowShape(), new LeftArrowShape(), new Lager() })
				nodeshapes[s.Name] = s;
			edgeshapes = new Dictionary<string, EdgeShape>(StringComparer.InvariantCultureIgnoreCase) { ["Line"] = new LineShape("Line") };
			styles = new VisualStyleSheet();
			species = new SpeciesConfig();
			config = new TemplateConfig();
			tools = new ToolDefinition { tools = new Evdavik.Tools.Tool[0] };
		}

		/// <summary>The input forms for objects of the data template (a form has the template's name), or null.</summary>
		public virtual string[] TemplateToForm(string templatename)
		{
			if (templatename == null || config?.Input == null || config.Input[templatename] == null) return null;
			return new[] { templatename };
		}

		/// <summary>Where a file of the template is kept.</summary>
		public virtual string DefaultPath(string filename) => filename;
	}

	/// <summary>
	/// Shape of a node: drawn in the node's rectangle; anchor spots are given in the unit square of that rectangle.
	/// </summary>
	public abstract class NodeShape : GraphShape
	{
		protected PointF[] m_AnchorSpots = new PointF[0];

		protected NodeShape() { }
		protected NodeShape(string name) : base(name) { }

		public PointF[] AnchorSpots
		{
			get => m_AnchorSpots;
			set => m_AnchorSpots = value ?? new PointF[0];
		}
		public int AnchorSpotCount => m_AnchorSpots.Length;

		/// <summary>Anchor spot nr in document coordinates; beyond the spots, the centre.</summary>
		public virtual PointF AnchorSpot(NodeObj node, int nr)
		{
			RectangleF r = node.AbsoluteRectangle;
			PointF p = nr >= 0 && nr < m_AnchorSpots.Length ? m_AnchorSpots[nr] : new PointF(.5f, .5f);
			return new PointF(r.Left + p.X * r.Width, r.Top + p.Y * r.Height);
		}

		public abstract GraphicsPath Path(VisualStyles styles, NodeObj node);

		/// <summary>Shadow, fill and outline of the path, as di.m_parts asks.</summary>
		public virtual void Draw(VisualStyles styles, NodeObj node, DrawInfo di)
		{
			using (GraphicsPath path = Path(styles, node))
			{
				if ((di.m_parts & DrawInfo.DrawParts.shadow) != 0)
				{
					// Only a style with a shadow colour casts a shadow.
					if (!(styles["ShadowColor"] is Color sc) || sc.IsEmpty) return;
					int transparency = styles["ShadowTransparency"] is int t ? t : 128;
					using (GraphicsPath shadow = (GraphicsPath)path.Clone())
					using (Matrix m = new Matrix())
					using (Brush b = new SolidBrush(Color.FromArgb(Math.Max(0, Math.Min(255, 255 - transparency)), sc)))
					{
						float off = styles["ShadowOffset"] is float o && o > 0 ? o : 3;
						m.Translate(off, off);
						shadow.Transform(m);
						di.m_graphics.FillPath(b, shadow);
					}
					return;
				}
				if ((di.m_parts & DrawInfo.DrawParts.fill) != 0)
				{
					Brush brush = CreateBrush(styles, di.m_alpha, node.AbsoluteRectangle);
					di.m_graphics.FillPath(brush, path);
					if (brush != Brushes.Transparent) brush.Dispose();
				}
				if ((di.m_parts & DrawInfo.DrawParts.outline) != 0)
					using (Pen pen = CreatePen(styles, di.m_alpha, di.m_graphics.Transform.Elements[0]))
						di.m_graphics.DrawPath(pen, path);
			}
		}

		/// <summary>The text inside the node's rectangle, aligned as the styles say.</summary>
		public virtual void DrawLabel(VisualStyles styles, NodeObj node, DrawInfo di, string text)
		{
			Brush b = CreateTextBrush(styles, di.m_alpha);
			using (var sf = new StringFormat { Alignment = styles["HorzAlignment"] is StringAlignment h ? h : StringAlignment.Center,
				LineAlignment = styles["VertAlignment"] is StringAlignment v ? v : StringAlignment.Center })
				di.m_graphics.DrawString(text, styles.Font ?? SystemFonts.DefaultFont, b, node.AbsoluteRectangle, sf);
			if (b != Brushes.Transparent) b.Dispose();
		}
	}

	public class RectangleShape : NodeShape
	{
		public RectangleShape() : base("Rectangle")
		{
			m_AnchorSpots = new PointF[] { new PointF(0, 0), new PointF(.5f, 0), new PointF(1, 0), new PointF(0, .5f), new PointF(.5f, .5f),
				new PointF(1, .5f), new PointF(0, 1), new PointF(.5f, 1), new PointF(1, 1) };
		}
		public override GraphicsPath Path(VisualStyles styles, NodeObj node)
		{
			var path = new GraphicsPath();
			path.AddRectangle(node.AbsoluteRectangle);
			return path;
		}
	}

	public class RoundRectangleShape : RectangleShape
	{
		public RoundRectangleShape() { Name = "RoundRectangle"; }
		public override GraphicsPath Path(VisualStyles styles, NodeObj node)
		{
			RectangleF r = node.AbsoluteRectangle;
			return Round.RoundPolygon(r, Math.Min(r.Width, r.Height) / 5);
		}
	}

	public class EllipseShape : NodeShape
	{
		public EllipseShape() : base("Ellipse")
		{
			const float d = 0.1464466f; // 0.5 - cos(45°)/2: the diagonal points on the ellipse
			m_AnchorSpots = new PointF[] { new PointF(d, d), new PointF(.5f, 0), new PointF(1 - d, d), new PointF(0, .5f), new PointF(.5f, .5f),
				new PointF(1, .5f), new PointF(d, 1 - d), new PointF(.5f, 1), new PointF(1 - d, 1 - d) };
		}
		public override GraphicsPath Path(VisualStyles styles, NodeObj node)
		{
			var path = new GraphicsPath();
			path.AddEllipse(node.AbsoluteRectangle);
			return path;
		}
	}

	/// <summary>
	/// Shape of an edge: a line through its control points; anchor spots are the control points.
	/// </summary>
	public abstract class EdgeShape : GraphShape
	{
		protected EdgeShape() { }
		protected EdgeShape(string name) : base(name) { }

		/// <summary>Edges offer their start, middle and end as anchors.</summary>
		public virtual int AnchorSpotCount => 3;

		public virtual PointF AnchorSpots(EdgeObj edge, int nr, PointF[] points)
		{
			if (points == null || points.Length == 0) return PointF.Empty;
			if (nr <= 0) return points[0];
			if (nr >= AnchorSpotCount - 1) return points[points.Length - 1];
			PointF a = points[(points.Length - 1) / 2], b = points[points.Length / 2];
			return new PointF((a.X + b.X) / 2, (a.Y + b.Y) / 2);
		}

		public abstract GraphicsPath Path(PointF[] points, VisualStyles styles, string text);
		public abstract void Draw(VisualStyles styles, PointF[] points, DrawInfo di);

		RectangleF LabelRect(PointF[] points, string text, VisualStyles styles, Graphics g)
		{
			PointF mid = AnchorSpots(null, 1, points);
			SizeF s = g != null ? g.MeasureString(text, styles.Font ?? SystemFonts.DefaultFont) : new SizeF(text.Length * 7, 14);
			return new RectangleF(mid.X - s.Width / 2, mid.Y - s.Height / 2, s.Width, s.Height);
		}
		public virtual void DrawLabel(VisualStyles styles, PointF[] points, DrawInfo di, string text)
		{
			if (string.IsNullOrEmpty(text)) return;
			Brush b = CreateTextBrush(styles, di.m_alpha);
			di.m_graphics.DrawString(text, styles.Font ?? SystemFonts.DefaultFont, b, LabelRect(points, text, styles, di.m_graphics));
			if (b != Brushes.Transparent) b.Dispose();
		}
		/// <summary>Adds the label's area to a hit path.</summary>
		public virtual void AddTextPath(GraphicsPath gp, PointF[] points, string text, VisualStyles styles)
		{
			gp.AddRectangle(LabelRect(points, text, styles, null));
		}
	}

	/// <summary>Straight segments through the control points, with the styles' arrow caps.</summary>
	public class LineShape : EdgeShape
	{
		public LineShape(string name) : base(name) { }

		public override GraphicsPath Path(PointF[] points, VisualStyles styles, string text)
		{
			var path = new GraphicsPath();
			if (points != null && points.Length > 1) path.AddLines(points);
			return path;
		}

		public override void Draw(VisualStyles styles, PointF[] points, DrawInfo di)
		{
			if (points == null || points.Length < 2) return;
			if (di.m_overwritePen != null) { di.m_overwritePen.DrawLine(di.m_graphics, points); return; }
			using (Pen pen = CreatePen(styles, di.m_alpha, di.m_graphics.Transform.Elements[0]))
			{
				float zoom = di.m_graphics.Transform.Elements[0];
				if (styles[new Style { key = "ArrowStart" }] is CustomLineCaps start) Cap.Adapt(pen, start, true, zoom);
				if (styles[new Style { key = "ArrowEnd" }] is CustomLineCaps end) Cap.Adapt(pen, end, false, zoom);
				di.m_graphics.DrawLines(pen, points);
			}
		}
	}

	/// <summary>List item painting a node shape of the template (null: no shape).</summary>
	public class PaintNodeShape : PaintValue
	{
		readonly ShapeTemplate m_template;
		public PaintNodeShape(string shapename, ShapeTemplate template) : base(shapename) { m_template = template; }

		public override void Paint(Graphics g, Rectangle r, Font f)
		{
			if (Value == null || m_template?.nodeshapes == null || !m_template.nodeshapes.TryGetValue((string)Value, out NodeShape shape))
			{
				TextRenderer.DrawText(g, "-", f, r, SystemColors.ControlText);
				return;
			}
			var node = new NodeObj() { AbsoluteRectangle = new RectangleF(r.Left + 1, r.Top + 1, r.Width - 3, r.Height - 3) };
			var styles = new VisualStyles { LineColor = Color.Black, LineWidth = 1, FillColor = Color.White };
			shape.Draw(styles, node, new DrawInfo(g, r, m_template));
		}
	}

	/// <summary>List item painting an edge shape of the template (null: no shape).</summary>
	public class PaintEdgeShape : PaintValue
	{
		readonly ShapeTemplate m_template;
		public PaintEdgeShape(string shapename, ShapeTemplate template) : base(shapename) { m_template = template; }

		public override void Paint(Graphics g, Rectangle r, Font f)
		{
			if (Value == null || m_template?.edgeshapes == null || !m_template.edgeshapes.TryGetValue((string)Value, out EdgeShape shape))
			{
				TextRenderer.DrawText(g, "-", f, r, SystemColors.ControlText);
				return;
			}
			var styles = new VisualStyles { LineColor = Color.Black, LineWidth = 1 };
			shape.Draw(styles, new[] { new PointF(r.Left + 2, r.Top + r.Height / 2f), new PointF(r.Right - 2, r.Top + r.Height / 2f) }, new DrawInfo(g, r, m_template));
		}
	}

	/// <summary>
	/// Undo command setting a value of a graph object, in the forms the graph code records it: (target, member, new value)
	/// or (target, member, old value, new value) for a change already made.
	/// </summary>
	public class ValueCommand<T> : Evdavik.Undo.ValueCommand<T>
	{
		public ValueCommand(object target, string property, T newValue) : base(target, property, newValue, 0) { }
		public ValueCommand(object target, string property, T oldValue, T newValue) : base(target, property, oldValue, newValue, 0) { }
		public ValueCommand(object target, string property, T oldValue, T newValue, int param) : base(target, property, oldValue, newValue, param) { }
	}

	/// <summary>The species' label in the current language (its name if it has none), for command names like "insert {0}".</summary>
	public class SpeciesLabel
	{
		readonly ShapeTemplate m_template;
		readonly string m_species;
		public SpeciesLabel(ShapeTemplate template, string species)
		{
			m_template = template;
			m_species = species;
		}
		public override string ToString()
		{
			GraphSpecies s = m_template?.species?[m_species];
			string label = s?.Label?.Current();
			return string.IsNullOrEmpty(label) ? m_species : label;
		}
	}
}
