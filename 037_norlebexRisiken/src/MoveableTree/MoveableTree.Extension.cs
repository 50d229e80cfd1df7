/*
 * Compacts a MoveableGrid node tree vertically and hosts it as a document node. Shrink works
 * bottom-up: each child subtree is compacted first, turned by ToMatrix into a bit matrix of its
 * node positions relative to the subtree origin, and then siblings are slid toward a neighbour
 * until their matrices would overlap, after which the parent is centred between its outer
 * children. MoveableTreeCollection keeps tree data and tree roots in case-insensitive dictionaries
 * and exposes them as name/value arrays for XML serialization. MoveableTreeExtension registers
 * that collection under a document member, MoveableTreeNode reads it through the same member to
 * fill its form, and RenderMoveableTree draws the form's rectangles for display and printing.
 */
using MoveableGrid;
using Evdavik;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Matrix;
using Evdavik.Nodes;
using Evdavik.Render;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Schema;
using System.Xml.Serialization;

namespace norlebex.Risiken.MoveableTree
{
  public static class TreeExtension
  {
    /// <summary>
    /// Recursion reaches the leaves first, so each child's matrix reflects its already compacted
    /// shape. With two or more children the first child is moved down toward the second, and each
    /// child from index 2 on is moved up toward its predecessor; the child at index 1 stays fixed
    /// as the anchor. The matrices in list are taken before any move and are not rebuilt
    /// afterwards.
    /// </summary>
    public static void Shrink(this MoveableGrid.NodeBox node)
    {
      if (node.Childs.Count == 1)
      {
        Shrink(node.Childs[0]);
      }
      else if (node.Childs.Count > 1)
      {
        var list = new List<BitMatrix>();
        foreach (NodeBox child in node.Childs)
        {
          Shrink(child);
          list.Add(child.ToMatrix());
        }
        FirstDown(node, list, 0);
        if (node.Childs.Count > 2)
        {
          for (int nmove = 2; nmove < node.Childs.Count; nmove++)
          {
            LastUp(node, list, nmove);
          }
        }
      }
      if (node.Childs.Count > 0)
      {
        // Integer midpoint of the outer children: first at Y 2 and last at Y 7 gives 4, and a
        // single child puts the parent on that child's row.
        int yc = (node.Childs.Last().Y + node.Childs.First().Y) / 2;
        if (yc != node.Y)
          node.Y = yc;
      }
    }

    /// <summary>
    /// Finds how far child nmove can move down toward child nmove+1. dy is the offset between the
    /// two subtree origins, and my, the gap between the two root rows, caps the shift. count grows
    /// until the matrices intersect at offset dy + count or count reaches my; the last value before
    /// that, count - 1, is applied with MoveTree. With my = 5 and a first overlap at count 3 the
    /// subtree moves down by 2; an overlap already at count 1 moves nothing and returns 0.
    /// </summary>
    static int FirstDown(NodeBox node, List<BitMatrix> list, int nmove)
    {
      int next = nmove + 1;
      int count = 0;
      int iNmove = node.Childs[nmove].TreeLocation.Y;
      int mabsYNmove = node.Childs[nmove].Location.Y;
      int iNext = node.Childs[next].TreeLocation.Y;
      int mabsYNext = node.Childs[next].Location.Y;
      int dy = iNmove - iNext;
      int my = mabsYNext - mabsYNmove;

      do
      {
        count++;
      }
      while (!list[next].IntersectsWith(list[nmove], 0, dy + count) && count < my);
      if ((count = count - 1) > 0)
      {
        node.Childs[nmove].MoveTree(new System.Drawing.Size(0, count));
        return count;
      }
      return 0;
    }

    /// <summary>
    /// Mirror of FirstDown: moves child nmove up toward child nmove-1, with count going negative
    /// and stopping at the first overlap or when it reaches my, which is negative when this child
    /// lies below its predecessor. With my = -4 and a first overlap at -3 the subtree moves by -2.
    /// </summary>
    static int LastUp(NodeBox node, List<BitMatrix> list, int nmove)
    {
      int next = nmove - 1;
      int count = 0;
      int iNmove = node.Childs[nmove].TreeLocation.Y;
      int mabsYNmove = node.Childs[nmove].Location.Y;
      int iNext = node.Childs[next].TreeLocation.Y;
      int mabsYNext = node.Childs[next].Location.Y;
      int dy = iNmove - iNext;
      int my = mabsYNext - mabsYNmove;

      do
      {
        count--;
      }
      while (!list[next].IntersectsWith(list[nmove], 0, dy + count) && count > my);
      if ((count = count + 1) < 0)
      {
        node.Childs[nmove].MoveTree(new System.Drawing.Size(0, count));
        return count;
      }
      return 0;
    }

    /// <summary>
    /// Rows are Y and columns X, both measured from TreeLocation, so each set bit marks one node of
    /// the subtree.
    /// </summary>
    public static BitMatrix ToMatrix(this NodeBox node)
    {
      var m = new BitMatrix(node.TreeHeight, node.TreeWidth);
      NodeToMatrix(node, m, node.TreeLocation);
      return m;
    }

    static void NodeToMatrix(NodeBox node, BitMatrix bm, Point root)
    {
      // An exception thrown while marking, such as an index outside the matrix, is discarded and
      // ends marking for the rest of this node's children.
      try
      {
        bm[node.Location.Y - root.Y, node.Location.X - root.X] = true;
        foreach (NodeBox child in node.Childs)
          NodeToMatrix(child, bm, root);
      }
      catch (Exception) { }
    }

    /// <summary>
    /// Collapses every node exactly level steps below this one; nodes above keep their Expanded
    /// state and deeper nodes are not visited. CollapseTo(0) collapses this node itself.
    /// </summary>
    public static void CollapseTo(this NodeBox node, int level)
    {
      if (level == 0)
      {
        node.Expanded = false;
        return;
      }
      foreach (NodeBox child in node.Childs)
        child.CollapseTo(level - 1);
    }
  }



  /// <summary>
  /// Name/value pair used because XmlSerializer does not serialize the dictionaries in
  /// MoveableTreeCollection; the name is written as an XML attribute.
  /// </summary>
  public class TreeDataMap
  {
    [XmlAttribute]
    public string name;
    public MoveableTreeData data;
  }

  public class TreeNodesMap
  {
    [XmlAttribute]
    public string name;
    public MoveableGrid.NodeBox tree;
  }

  /// <summary>
  /// Stored in the document under "Evdavik.MTC". On load, both dictionaries are rebuilt from the Data
  /// and Nodes arrays.
  /// </summary>
  public class MoveableTreeCollection
  {
    [XmlIgnore]
    public Dictionary<string, MoveableTreeData> TreeData { get; private set; }
    [XmlIgnore]
    public Dictionary<string, MoveableGrid.NodeBox> TreeNodes { get; private set; }

    public MoveableTreeCollection()
    {
      // Keys compare case-insensitively, so names that differ only in case refer to the same
      // entry.
      TreeData = new Dictionary<string, MoveableTreeData>(StringComparer.InvariantCultureIgnoreCase);
      TreeNodes = new Dictionary<string, MoveableGrid.NodeBox>(StringComparer.InvariantCultureIgnoreCase);
    }

    [XmlElement("TreeData")]
    public TreeDataMap[] Data
    {
      // Builds a new snapshot array on each call; changing that array does not change the
      // dictionary.
      get
      {
        var list = new List<TreeDataMap>();
        foreach (var kvp in TreeData)
        {
          list.Add(new TreeDataMap() { name = kvp.Key, data = kvp.Value });
        }
        return list.ToArray();
      }
      // Clears first so a load replaces the existing entries; a null array leaves the dictionary
      // empty, and two names equal under the case-insensitive comparer make Add throw.
      set
      {
        TreeData.Clear();
        if (value != null)
          foreach (var t in value)
          {
            TreeData.Add(t.name, t.data);
          }
      }
    }

    [XmlElement("TreeNodes")]
    public TreeNodesMap[] Nodes
    {
      get
      {
        var list = new List<TreeNodesMap>();
        foreach (var kvp in TreeNodes)
        {
          list.Add(new TreeNodesMap() { name = kvp.Key, tree = kvp.Value });
        }
        return list.ToArray();
      }
      set
      {
        TreeNodes.Clear();
        if (value != null)
          foreach (var t in value)
          {
            TreeNodes.Add(t.name, t.tree);
          }
      }
    }
  }

  [Extension("MTC", "MoveableTree Collection")]
  public class MoveableTreeExtension : Extension
  {
    public MoveableTreeExtension()
    {
      m_DisplayName = "Evdavik MoveableTree Collection";
      // Binds the member name "Evdavik.MTC" to MoveableTreeCollection; MoveableTreeNode opens the
      // same name through SafeWrap.
      AddSpecification(new MemberSpecification("Evdavik.MTC", typeof(MoveableTreeCollection), "MoveableTreeCollection"));
    }
  }

  [Node("MoveableTree", "MoveableTree")]
  public class MoveableTreeNode : PrintableNode, IRendering
  {
    MoveableTree form;
    SafeWrap<MoveableTreeCollection> formdata;

    /// <summary>
    /// The form is created once and kept, so later calls return the same instance.
    /// </summary>
    public override Control control()
    {
      if (form == null)
      {
        form = new MoveableTree();
        form.CurrentDocument = m_document;
        form.LoadTemplate();
      }
      return form;
    }

    void IRendering.SetData(Evdavik.Render.Paragraph ri)
    {
      // Ensures the form exists before its rectangle list and grid are handed to the
      // RenderMoveableTree that CreateRenderInfo places at index 0 of the paragraph.
      control();
      (ri[0] as RenderMoveableTree).SetData(form.Get_IRectList, form.Get_Grid);
    }

    public override Evdavik.Render.Paragraph CreateRenderInfo(bool printing)
    {
      return new Paragraph(new RenderMoveableTree(), this);
    }

    /// <summary>
    /// Needs form from control() and formdata from OnSetDocument. Each node name gets its own
    /// MoveableTreeData, created on first use, while all nodes share the collection's TreeNodes
    /// dictionary.
    /// </summary>
    public override void ToForm()
    {
      MoveableTreeData mtd;
      if (!formdata.Content.TreeData.TryGetValue(NodeName, out mtd))
      {
        mtd = new MoveableTreeData();
        formdata.Content.TreeData.Add(NodeName, mtd);
      }
      form.TreeRoots = formdata.Content.TreeNodes;
      form.Data = mtd;
    }

    protected override void OnSetDocument()
    {
      base.OnSetDocument();
      formdata = new SafeWrap<MoveableTreeCollection>(m_document, "Evdavik.MTC");
    }
  }
  public class RenderMoveableTree : RenderInfo
  {
    MoveableGrid.MoveableGrid.RectangleList TreeNodes = null;
    MoveableGrid.IGridConverter grid;
    protected float _scale;

    public RenderMoveableTree() : base() { }

    /// <summary>
    /// Only visible rectangles are drawn, each at the pixel position the grid converter gives for
    /// its grid cell; nothing is drawn before SetData.
    /// </summary>
    public override void Draw(Graphics g, int page, bool print)
    {
      if (TreeNodes != null)
        foreach (MoveableGrid.IRectangular node in TreeNodes.List)
          if (node.Visible)
          {
            node.Draw(g, grid.GridToPixel(new Point(node.X, node.Y)), grid);
          }
    }

    /// <summary>
    /// ... auf Grösser der angegebenen Seite anpassen
    /// </summary>
    /// <param name="r"></param>
    public override void render(RenderLayoutArgs r)
    {
      // When printing, the drawing is scaled down to fit the page with its aspect ratio kept: 1000
      // x 500 on an 800 x 1000 page gives min(0.8, 2) = 0.8. It is never scaled up, and outside
      // printing _scale keeps its last value.
      if (r.printing)
      {
        if (size.Width > r.pagewidth || size.Height > r.defaultpageheight)
        {
          _scale = Math.Min(r.pagewidth / (float)size.Width, r.defaultpageheight / (float)size.Height);
        }
        else
        {
          _scale = 1;
        }
      }
    }

    public override SizeF size
    {
      get
      {
        // Requires SetData first, because both the grid size and the converter come from it.
        return new SizeF(grid.GridToPixel(new Point(TreeNodes.Size)));
      }
    }

    public void SetData(MoveableGrid.MoveableGrid.RectangleList data, IGridConverter GridConverter)
    {
      TreeNodes = data;
      grid = GridConverter;
    }

    /// <summary>
    /// A _scale of 0, its value before the first printing layout, is reported as 1.
    /// </summary>
    public override float PrintScale { get { return _scale == 0 ? 1 : _scale; } }

  }






}
