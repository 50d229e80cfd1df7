/*
 * Edits the per-class styles of a shape template. A tree groups the template's classes into node
 * classes and edge classes. Selecting a class loads its edit pages into the tab control and shows
 * it in the preview box. The constructor builds the page lookup, empties the tab control and fills
 * the tool image list and both shape pickers; the Load handler then builds the tree. Page values
 * are written back to the selected tree node on each editor change, before a new selection and on
 * closing. SelectionChanging blocks that write-back while a node's values are being loaded into
 * the pages.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using Evdavik.Basics;
using Evdavik.StyleEditor;
using Evdavik.Styles;

namespace Evdavik.Graph
{
	public partial class FormSpecies : Form, ICultureChanged
	{
		/// <summary>
		/// Keys equal the designer Name of each page, so a name from EditPages works both here and
		/// in DetailTab.TabPages.IndexOfKey.
		/// </summary>
		public Dictionary<string, TabPage> m_pages;
		public ImageList m_imageList;
		IStyleClassCollection m_styles = null;
		SpeciesConfig m_species = null;
		ShapeTemplate m_shapetemplate;
		protected RootNode m_current = null;
		protected TabPage m_LastSelected = null;
		/// <summary>
		/// True only inside treeView1_AfterSelect, so any ValueModified raised while pages are
		/// filled does not save half-loaded values or repaint.
		/// </summary>
		protected bool SelectionChanging = false;
		GraphSpecies m_PreviewSpecies = null;

		public FormSpecies(ShapeTemplate shapetemplate)
		{
			InitializeComponent();
			m_shapetemplate = shapetemplate;
			m_styles = m_shapetemplate.styles;
			m_species = m_shapetemplate.species;
			m_pages = new Dictionary<string, TabPage>();
			m_pages.Add("PageZoom", PageZoom);
			m_pages.Add("PageLine", PageLine);
			m_pages.Add("PageFont", PageFont);
			m_pages.Add("PageFill", PageFill);

			// The tab control starts empty; treeView1_AfterSelect inserts only the pages that the
			// selected node lists.
			DetailTab.TabPages.Clear();
			m_styles = shapetemplate.styles;
			m_species = shapetemplate.species;

			m_imageList = new ImageList();
			// Images are keyed by each tool's Species; a tool whose CreateImage returns null gets
			// no image.
			for (int i = 0; i < m_shapetemplate.tools.tools.Length; i++)
			{
				Image image = m_shapetemplate.tools.tools[i].CreateImage();
				if (image != null) m_imageList.Images.Add(m_shapetemplate.tools.tools[i].Species, image);
			}
			treeView1.ImageList = m_imageList;
			NodeFormBox.Items.Add(new PaintNodeShape(null, m_shapetemplate));
			NodeFormBox.Items.Add(new PaintNodeShape("Rectangle", m_shapetemplate));
			NodeFormBox.Items.Add(new PaintNodeShape("RoundRectangle", m_shapetemplate));
			NodeFormBox.Items.Add(new PaintNodeShape("Ellipse", m_shapetemplate));
			NodeFormBox.Items.Add(new PaintNodeShape("Cylinder", m_shapetemplate));
			NodeFormBox.Items.Add(new PaintNodeShape("Caro", m_shapetemplate));
			NodeFormBox.Items.Add(new PaintNodeShape("TriangleTipUp", m_shapetemplate));
			NodeFormBox.Items.Add(new PaintNodeShape("TriangleTipDown", m_shapetemplate));
			NodeFormBox.Items.Add(new PaintNodeShape("TipLeftRect", m_shapetemplate));
			NodeFormBox.Items.Add(new PaintNodeShape("TipUpRect", m_shapetemplate));
			NodeFormBox.Items.Add(new PaintNodeShape("TipRightRect", m_shapetemplate));
			NodeFormBox.Items.Add(new PaintNodeShape("TipDownRect", m_shapetemplate));
			NodeFormBox.Items.Add(new PaintNodeShape("LeftArrow", m_shapetemplate));
			NodeFormBox.Items.Add(new PaintNodeShape("RightArrow", m_shapetemplate));
			NodeFormBox.Items.Add(new PaintNodeShape("Lager", m_shapetemplate));
			NodeFormBox.PropertyName = "Shape";

			LineFormBox.Items.Add(new PaintEdgeShape(null, m_shapetemplate));
			LineFormBox.Items.Add(new PaintEdgeShape("Line", m_shapetemplate));
			LineFormBox.Items.Add(new PaintEdgeShape("Curve", m_shapetemplate));
			LineFormBox.PropertyName = "Shape";

			ResourceCulture.Handle(this);
		}

		#region ICultureChanged Members

		public void OnCultureChanged()
		{
			ILocalizeString tr = Central.Instance.Get<ILocalizeString>(Sole.Translator);
			PreviewBox.Text = tr["Style.Preview"];
			PageZoom.Text = tr["Style.Zoom"];
			PageLine.Text = tr["Style.Line"];
			PageFill.Text = tr["Style.Area"];
			PageFont.Text = tr["Style.Font"];
			ButtonClose.Text = tr["Close"];
			this.Text = tr["Style.Editor"];
		}

		#endregion

		/// <summary>
		/// Every name returned by EditPages must be a key in m_pages, or the dictionary lookup
		/// throws.
		/// </summary>
		protected void SaveFormValues()
		{
			if (m_current != null)
			{
				foreach (string page in m_current.EditPages())
					m_current.FromForm(page, m_pages[page]);
			}
		}

		/// <summary>
		/// The old node's values are saved before m_current is replaced; the reverse order would
		/// write the old pages into the new node.
		/// </summary>
		private void treeView1_AfterSelect(object sender, TreeViewEventArgs e)
		{
			SelectionChanging = true;
			try
			{
				SaveFormValues();
				if (m_current is SpeciesNode) //save latest font made in the editor
				{
					SpeciesNode sn = m_current as SpeciesNode;
					IStyleClass sty = sn.Specie.Styles;
					if (sty.StoredStyle(new Style { key = "FontName" }) != null)
						editFont1.SaveFavourite((string)sty.StoredStyle(new Style { key = "FontName" }));
				}

				m_current = (RootNode)e.Node;
				if (e.Node is SpeciesNode)
					PreviewSpecies = (e.Node as SpeciesNode).Specie;
				else
					PreviewSpecies = null;

				// The selected tab is remembered before the pages are rearranged, so the same page
				// can be selected again if the new node also has it.
				if (DetailTab.SelectedTab != null)
					m_LastSelected = DetailTab.SelectedTab;
				int nOffset = 0;
				// With no pages the tabs are cleared and the method returns early; finally still
				// resets SelectionChanging.
				if (m_current.EditPages().Length == 0)
				{
					DetailTab.TabPages.Clear();
					return;
				}
				// Merges the pages in place, with nOffset as the next target position. Example:
				// tabs [Zoom, Line, Font] and pages [Line, Fill]. Line sits at 1, so Zoom is
				// removed. Fill is missing, so it is inserted at 1, giving [Line, Fill, Font]. The
				// trailing loop then removes Font.
				foreach (string page in m_current.EditPages())
				{
					TabPage tp = m_pages[page];
					m_current.ToForm(page, tp);
					int nIndex = DetailTab.TabPages.IndexOfKey(page);
					if (nIndex < 0)  // Seite noch nicht vorhanden
					{
						DetailTab.TabPages.Insert(nOffset, tp); // dann neue Seite an nOffset Position einfügen
					}
					else
					{
						while (nIndex > nOffset) // andernfalls davorliegende Seiten entfernen, bis die Seite an der richtigen Stelle ist
						{
							DetailTab.TabPages.RemoveAt(nOffset);
							nIndex--;
						}
					}
					nOffset++;
				}

				while (DetailTab.TabPages.Count > nOffset) // überflüssige Seiten ganz hinten entfernen
				{
					DetailTab.TabPages.RemoveAt(nOffset);
				}

				// alte TabPage wieder auswählen
				if (m_LastSelected != null && DetailTab.TabPages.Contains(m_LastSelected))
					DetailTab.SelectedTab = m_LastSelected;
			}
			finally
			{
				SelectionChanging = false;
			}
		}

		/// <summary>
		/// Classes whose Shape is neither NodeShape nor EdgeShape appear in neither group; each
		/// class gets the style class stored under its Name.
		/// </summary>
		private void FormSpecies_Load(object sender, EventArgs e)
		{
			treeView1.BeginUpdate();
			TreeNode nodes = new RootNode(Central.Instance.Get<ILocalizeString>(Sole.Translator)["Obj.Nodes"], null);
			foreach (string key in m_species.species.Keys)
			{
				if (m_species.species[key].Shape is NodeShape)
				{
					IStyleClass sty = m_styles[m_species.species[key].Name];
					nodes.Nodes.Add(new SpeciesNode(m_species.species[key], sty, m_shapetemplate));
				}
			}
			treeView1.Nodes.Add(nodes);
			nodes = new RootNode(Central.Instance.Get<ILocalizeString>(Sole.Translator)["Obj.Edges"], null);
			foreach (string key in m_species.species.Keys)
			{
				if (m_species.species[key].Shape is EdgeShape)
				{
					IStyleClass sty = m_styles[m_species.species[key].Name];
					nodes.Nodes.Add(new SpeciesNode(m_species.species[key], sty, m_shapetemplate));
				}
			}
			treeView1.Nodes.Add(nodes);
			treeView1.ExpandAll();
			treeView1.EndUpdate();
		}

		/// <summary>
		/// Saves the open node's pages the same way SaveFormValues does, then calls UpdateCache on
		/// every class.
		/// </summary>
		private void FormSpecies_FormClosing(object sender, FormClosingEventArgs e)
		{
			if (m_current != null)
			{
				foreach (string page in m_current.EditPages())
				{
					TabPage tp = m_pages[page];
					m_current.FromForm(page, tp);
				}
			}
			foreach (GraphSpecies sty in m_species.species.Values)
				sty.UpdateCache(); // clear cache
		}

		/// <summary>
		/// The setter repaints the preview; with null the paint handler draws nothing but the group
		/// box itself.
		/// </summary>
		protected GraphSpecies PreviewSpecies
		{
			get { return m_PreviewSpecies; }
			set
			{
				m_PreviewSpecies = value;
				PreviewBox.Invalidate();
			}
		}

		/// <summary>
		/// The target is the client area shrunk by 20 on each side. For an edge it is reshaped to
		/// about twice as wide as high. Example: a 462x141 client gives 422x101, then
		/// Inflate((202-422)/2, -2) gives 202x97. The three points form an arch from bottom-left,
		/// up to a quarter of the height at the centre, and down to bottom-right.
		/// </summary>
		private void groupBox1_Paint(object sender, PaintEventArgs e)
		{
			if (m_PreviewSpecies != null)
			{
				e.Graphics.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias;
				m_PreviewSpecies.UpdateCache();
				RectangleF zielrect = new RectangleF(new Point(0, 0), PreviewBox.ClientSize);
				zielrect.Inflate(-20, -20);

				if (m_PreviewSpecies.Shape is NodeShape)
				{
					PreviewNodeObj pvo = new PreviewNodeObj();
					pvo.text = "Text";
					pvo.Species = m_PreviewSpecies;
					pvo.AbsoluteRectangle = zielrect;
					DrawInfo di = new DrawInfo(e.Graphics, zielrect, m_shapetemplate);
					pvo.Draw(di);
				}
				else
				{
					zielrect.Inflate(((zielrect.Height * 2) - zielrect.Width) / 2, -2);
					DrawInfo di = new DrawInfo(e.Graphics, zielrect, m_shapetemplate);
					PointF[] pa = new PointF[3];
					pa[0] = new PointF(zielrect.Left, zielrect.Bottom);
					pa[1] = new PointF(zielrect.Left + zielrect.Width / 2, zielrect.Top + zielrect.Height / 4);
					pa[2] = new PointF(zielrect.Right, zielrect.Bottom);
					(m_PreviewSpecies.Shape as EdgeShape).Draw(m_PreviewSpecies.Styles, pa, di);
				}
			}
		}

		/// <summary>
		/// All editors and both shape pickers raise this handler, so any edit is stored at once and
		/// shown in the preview.
		/// </summary>
		private void OnValueModified(object sender, EventArgs e)
		{
			if (!SelectionChanging)
			{
				SaveFormValues();
				PreviewBox.Invalidate();
			}
		}
	}
}
