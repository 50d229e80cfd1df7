/*
 * Holds a diagram's nodes and edges in two observable lists, keeps the current selection, and
 * forwards list events and repaint requests to its own subscribers. Drawing goes nodes, then
 * edges, then the extra on-top drawables, while hit testing walks edges and then nodes in reverse,
 * so the object painted last is tested first. Object IDs are numeric strings filled in lazily by
 * EnsureOIDs, which the Nodes and Edges getters and selection notifications call. XML loading
 * takes two steps: the Nodes and Edges setters only stash arrays, and RestoreAfterDeserialization
 * must be called later with a species provider to insert them.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using System.Xml.Serialization;

namespace Evdavik.Graph
{
  /// <summary>
  /// stellt die sortierten Daten des Diagramms zur Verfügung
  /// </summary>
  public class GraphLayer : ISelectableCollection ,ISelectedCollection
  {
    /// <summary>
    /// Both lists are subscribed in the constructor, so their insert, remove and invalidate events
    /// reach this layer's own events.
    /// </summary>
    GraphObjectList<NodeObj> m_nodes;
    GraphObjectList<EdgeObj> m_edges;
    List<GraphObject> m_selection;
    /// <summary>
    /// zusätzliche Objekte, die nach den Knoten und Kanten gemalt werden
    /// </summary>
    [XmlIgnore]
    public List<IDrawable> m_drawontop;
    /// <summary>
    /// Arrays set by XML deserialization and held until RestoreAfterDeserialization, which sets
    /// them back to null once they are used.
    /// </summary>
    NodeObj[] m_deserializedNO;
    EdgeObj[] m_deserializedEO;

    public event BeforeDrawDelegate BeforeDraw;
    public event GraphObject.AskInvalidateDelegate AskInvalidate;

    public GraphLayer()
    {
      m_nodes = new GraphObjectList<NodeObj>();
      m_edges = new GraphObjectList<EdgeObj>();

      m_nodes.AskInvalidate += new GraphObject.AskInvalidateDelegate(this.OnAskObjectInvalidate);
      m_edges.AskInvalidate += new GraphObject.AskInvalidateDelegate(this.OnAskObjectInvalidate);
      m_nodes.Inserted += new GraphObjectList<NodeObj>.InsertedHandler(this.OnInserted);
      m_edges.Inserted += new GraphObjectList<EdgeObj>.InsertedHandler(this.OnInserted);
      m_nodes.Removed += new GraphObjectList<NodeObj>.InsertedHandler(this.OnRemoved);
      m_edges.Removed += new GraphObjectList<EdgeObj>.InsertedHandler(this.OnRemoved);

      m_selection = new List<GraphObject>();
      m_drawontop = new List<IDrawable>();
    }


    /// <summary>
    /// Nodes come first, followed by edges, each in list order.
    /// </summary>
    public object[] SelectableItems
    {
      get
      {
        object[] objs = new object[m_nodes.Count + m_edges.Count];
        ((System.Collections.ICollection)m_nodes).CopyTo(objs, 0);
        ((System.Collections.ICollection)m_edges).CopyTo(objs, m_nodes.Count);
        return objs;
      }
    }
    public object[] SelectedItems
    {
      get
      {
        return m_selection.ToArray();
      }
    }
    public GraphObject[] SelectedObjects
    {
      get
      {
        return m_selection.ToArray();
      }
    }
    public GraphSelection Selection
    {
      get
      {
        return new GraphSelection(m_selection.ToArray());
      }
    }
    /// <summary>
    /// The selection keeps one master object, the first one selected, and marks later ones as
    /// slaves. In replace mode the call returns without notifying when nothing changes (empty
    /// selection and null, or the single selected object chosen again); otherwise the old selection
    /// is cleared without notification and the new object becomes master. Toggle chooses add or
    /// remove from the object's current Selected flag. SelectionChanged is raised once at the end.
    /// </summary>
    public void Select(object obj, SelectMode mode)
    {
      if (mode == SelectMode.replace)
      {
        if (m_selection.Count == 0 && obj == null)
        {
          return;
        }
        if (m_selection.Count == 1 && m_selection[0] == obj)
        {
          return;
        }
        UnSelectAll(false);
      }
      if (mode == SelectMode.add || 
          mode == SelectMode.replace ||
         (mode == SelectMode.toggle && ! ((GraphObject)obj).Selected))
      {
        // The first object in an empty selection becomes master; selecting A and then adding B
        // leaves A master and B slave.
        if (m_selection.Count == 0)
        {
          ((GraphObject)obj).MasterSelected = true;
        }
        else
        {
          ((GraphObject)obj).SlaveSelected = true;
        }
        m_selection.Add((GraphObject)obj);
      }
      else if (mode == SelectMode.remove ||
              (mode == SelectMode.toggle && ((GraphObject)obj).Selected))
      {
        ((GraphObject)obj).Unselect();
        m_selection.Remove((GraphObject)obj);
      }
      OnSelectionChanged((GraphObject)obj);
    }
    public void Select(object obj)
    {
      this.Select(obj, SelectMode.replace);
    }

    public event SelectionChangedDelegate SelectionChanged;
    public event AddRemoveHandler AfterObjectAdded;
    public event AddRemoveHandler BeforeObjectRemoved;
    public event AddRemoveHandler AfterObjectRemoved;

    /// <summary>
    /// OIDs are assigned before handlers see the selection, but only when a handler is subscribed.
    /// </summary>
    protected void OnSelectionChanged(GraphObject newObject)
    {
      if (SelectionChanged != null)
      {
        EnsureOIDs();
        SelectionChanged(this, m_selection.ToArray());
      }
    }
    /// <summary>
    /// Gives each object with an empty OID the smallest decimal number not already in use, compared
    /// case-insensitively. With OIDs "1" and "3" present and two objects lacking one, those get "2"
    /// and "4". Existing OIDs go into a dictionary with Add, so two objects sharing an OID make it
    /// throw; RepareOIDs clears such duplicates first.
    /// </summary>
    public void EnsureOIDs()
    {
      Dictionary<string, int> oids = new Dictionary<string, int>(System.StringComparer.InvariantCultureIgnoreCase);
      List<GraphObject> objs = new List<GraphObject>();
      foreach (GraphObject g in m_nodes)
      {
        if (!string.IsNullOrEmpty(g.OID))
        {
          oids.Add(g.OID, 0);
        }
        else
        {
          objs.Add(g);
        }
      }
      foreach (GraphObject g in m_edges)
      {
        if (!string.IsNullOrEmpty(g.OID))
        {
          oids.Add(g.OID, 0);
        }
        else
        {
          objs.Add(g);
        }
      }
      int i = 1;
      foreach (GraphObject g in objs)
      {
        while (oids.ContainsKey(i.ToString()))
        {
          i++;
        }
        g.OID = i.ToString();
        i++;
      }
    }

    /// <summary>
    /// Returns the smallest positive number whose string is not an OID in either list, without
    /// assigning it; with "1", "2" and "4" taken it returns "3". FindById compares exactly, unlike
    /// the case-insensitive check in EnsureOIDs.
    /// </summary>
    public string CreateOID()
    {
      int i = 1;
      while (NodeList.FindById(i.ToString()) != null || EdgeList.FindById(i.ToString()) != null)
      {
        i++;
      }
      return i.ToString();
    }

    /// <summary>
    /// Keeps the first occurrence of each OID in nodes-then-edges order and clears later
    /// duplicates, so a node keeps its ID over an edge with the same one. If anything was cleared
    /// or empty, EnsureOIDs then numbers the blanks.
    /// </summary>
    public void RepareOIDs()
    {
      Dictionary<string, int> oids = new Dictionary<string, int>(System.StringComparer.InvariantCultureIgnoreCase);
      bool repare = false;
      foreach (GraphObject g in m_nodes)
      {
        if (!string.IsNullOrEmpty(g.OID))
        {
          if (!oids.ContainsKey(g.OID))
          {
            oids.Add(g.OID, 0);
          }
          else
          {
            g.OID = null;
            repare = true;
          }
        }
        else
        {
          repare = true;
        }
      }
      foreach (GraphObject g in m_edges)
      {
        if (!string.IsNullOrEmpty(g.OID))
        {
          if (!oids.ContainsKey(g.OID))
          {
            oids.Add(g.OID, 0);
          }
          else
          {
            g.OID = null;
            repare = true;
          }
        }
        else
        {
          repare = true;
        }
      }
      if (repare)
      {
        EnsureOIDs();
      }
    }

    public NodeObj[] Nodes
    {
      get
      {
        // Reading the array numbers objects without an OID, so the caller sees every object with
        // an ID; the array is new, the objects are the listed ones.
        EnsureOIDs();
        NodeObj[] nodes = new NodeObj[m_nodes.Count];
        ((System.Collections.ICollection)m_nodes).CopyTo(nodes, 0);
        return nodes;
      }
      set
      {
        // store for deserilization
        // we cannot insert nodes, because species provider is not loaded at this time
        m_deserializedNO = value;
      }
    }
    public EdgeObj[] Edges
    {
      get
      {
        EnsureOIDs();
        EdgeObj[] edges = new EdgeObj[m_edges.Count];
        ((System.Collections.ICollection)m_edges).CopyTo(edges, 0);
        return edges;
      }
      set
      {
        // store for deserilization
        // we cannot insert nodes, because species provider is not loaded at this time
        m_deserializedEO = value;
      }
    }



    /// <summary>
    /// inserts the nodes and edges stored during XML deserialization, once their species are known
    /// </summary>
    /// <param name="species"></param>
    public void RestoreAfterDeserialization(ISpeciesProvider species)
    {
      // Existing objects are removed first; since the stashed arrays are set to null after use, a
      // second call leaves both lists empty.
      m_nodes.Clear();
      m_edges.Clear();
      if (m_deserializedNO != null)
      {
        foreach (NodeObj n in m_deserializedNO)
        {
          // Nodes without a species name, or whose species the provider does not return, are
          // dropped.
          if (!string.IsNullOrEmpty(n.SpeciesName))
          {
            GraphSpecies s = species[n.SpeciesName];
            if (s != null)
            {
              n.Species = s;
              m_nodes.Insert(m_nodes.Count, n);
            }
          }
        }
        m_deserializedNO = null;

        // Edges are restored after nodes, and only when the node array was present, because
        // EstablishNodes works against the inserted nodes; an edge is skipped unless its species
        // is known and EstablishNodes returns true.
        if (m_deserializedEO != null)
        {
          foreach (EdgeObj e in m_deserializedEO)
          {
            if (!string.IsNullOrEmpty(e.SpeciesName))
            {
              GraphSpecies s = species[e.SpeciesName];
              if (s != null && e.EstablishNodes(m_nodes, m_edges))
              {
                e.Species = s;
                m_edges.Insert(m_edges.Count, e);
              }
            }
          }
          m_deserializedEO = null;
        }
        // Loaded IDs may be missing or repeated, so they are normalized here.
        RepareOIDs();
      }
    }


    /// <summary>
    /// NodeObj collection as GraphObjectList. This data structure is based on BindingList<T> and linked with OID's
    /// </summary>
    [XmlIgnore]
    public GraphObjectList<NodeObj> NodeList { get { return m_nodes; } }
    [XmlIgnore]
    public GraphObjectList<EdgeObj> EdgeList { get { return m_edges; } }

    /// <summary>
    /// Pass false when a new selection follows at once, as Select does, to avoid a notification for
    /// the empty intermediate state.
    /// </summary>
    public void UnSelectAll(bool notify)
    {
      foreach (GraphObject g in m_selection)
      {
        g.Unselect();
      }
      m_selection.Clear();
      if (notify)
      {
        OnSelectionChanged(null);
      }
    }
    public void UnSelect(GraphObject g)
    {
      g.Unselect();
      m_selection.Remove(g);
      OnSelectionChanged(g);
    }
    /// <summary>
    /// Edges touching a selected node are added to the deletion set so none is left pointing at a
    /// removed object. The selection is cleared before removal, each object is removed only if
    /// still in its list, and the whole set, added edges included, is returned.
    /// </summary>
    public List<GraphObject> DeleteSelection()
    {
      List<GraphObject> selection = new List<GraphObject>(m_selection);
      foreach (EdgeObj e in m_edges)
      {
        if ((selection.Contains(e.Source) || selection.Contains(e.Target)) && ! selection.Contains(e))
        {
          selection.Add(e);
        }

      }
      UnSelectAll(true);

      foreach (GraphObject obj in selection)
      {
          if (obj is NodeObj && m_nodes.Contains(obj as NodeObj))
          {
              m_nodes.Remove((NodeObj)obj);
          }
          if (obj is EdgeObj && m_edges.Contains(obj as EdgeObj))
          {
              m_edges.Remove((EdgeObj)obj);
          }
      }
      UnSelectAll(true);
      return selection;
    }
    /// <summary>
    /// Node and edge lists feed the same AfterObjectAdded and AfterObjectRemoved events, so
    /// subscribers get both kinds through one event each.
    /// </summary>
    public void OnInserted(GraphObjectList<NodeObj> list, GraphObject item, int index)
    {
      if (AfterObjectAdded != null)
      {
        AfterObjectAdded(this, item);
      }
    }
    public void OnRemoved(GraphObjectList<NodeObj> list, GraphObject item, int index)
    {
      if (AfterObjectRemoved != null)
      {
        AfterObjectRemoved(this, item);
      }
    }
    public void OnInserted(GraphObjectList<EdgeObj> list, GraphObject item, int index)
    {
      if (AfterObjectAdded != null)
      {
        AfterObjectAdded(this, item);
      }
    }
    public void OnRemoved(GraphObjectList<EdgeObj> list, GraphObject item, int index)
    {
      if (AfterObjectRemoved != null)
      {
        AfterObjectRemoved(this, item);
      }
    }
    public System.Drawing.RectangleF BoundingRectangle
    {
      get
      {
        // An empty list is left out of the union, as its empty rectangle would add the point (0,0);
        // an empty layer gives an empty rectangle.
        if (m_edges.Count == 0) return m_nodes.TotalArea();
        if (m_nodes.Count == 0) return m_edges.TotalArea();
        return System.Drawing.RectangleF.Union(m_nodes.TotalArea(), m_edges.TotalArea());
      }
    }

    
    /// <summary>
    /// Repaint requests travel from object to list to layer; AskInvalidate handlers add the views
    /// that should repaint.
    /// </summary>
    protected void OnAskObjectInvalidate(List<IInvalidatable> listener)
    {
      if (AskInvalidate != null)
      {
        AskInvalidate(listener);
      }
    }
    
    public void OnBeforeDraw(DrawInfo di)
    {
      if (BeforeDraw != null)
      {
        BeforeDraw(di);
      }
    }

    public delegate void BeforeDrawDelegate(DrawInfo di);

    /// <summary>
    /// Nodes are painted before edges, so edges appear on top, and m_drawontop items come last.
    /// Hidden objects are skipped and get no BeforeDraw call. One DrawInfo is reused for all
    /// objects, with m_object set to the current one so BeforeDraw handlers can adjust it; it is
    /// null while on-top items draw.
    /// </summary>
    public void Draw(Graphics g, RectangleF r, DrawInfo.LevelState state, ShapeTemplate template)
    {
      DrawInfo di = new DrawInfo(g, r,template);
      di.m_LevelState = state;
      // The three hatch brushes exist only in strikeout mode and are disposed at the end of this
      // pass.
      if ((di.m_LevelState & DrawInfo.LevelState.strikout) != 0)
      {
        di.m_strikeOutBrush1 = new HatchBrush(HatchStyle.BackwardDiagonal, System.Drawing.Color.Red, System.Drawing.Color.Transparent);
        di.m_strikeOutBrush2 = new HatchBrush(HatchStyle.BackwardDiagonal, System.Drawing.Color.Blue, System.Drawing.Color.Transparent);
        di.m_strikeOutBrush3 = new HatchBrush(HatchStyle.BackwardDiagonal, System.Drawing.Color.Green, System.Drawing.Color.Transparent);
      }
      GraphObject o;
      for (int i = 0; i < m_nodes.Count; i++)
      {
        o = m_nodes[i];
        if (!o.Hidden)
        {
          di.m_object = o;
          if (BeforeDraw != null)
          {
            BeforeDraw(di);
          }
          o.Draw(di);
        }
      }
      for (int i = 0; i < m_edges.Count; i++)
      {
        o = m_edges[i];
        if (!o.Hidden)
        {
          di.m_object = o;
          if (BeforeDraw != null)
          {
            BeforeDraw(di);
          }
          o.Draw(di);
        }
      }
      di.m_object = null;
      for (int i = 0; i < m_drawontop.Count; i++)
      {
          m_drawontop[i].Draw(di);
      }
      if ((state & DrawInfo.LevelState.strikout) != 0)
      {
        di.m_strikeOutBrush1.Dispose();
        di.m_strikeOutBrush2.Dispose();
        di.m_strikeOutBrush3.Dispose();
      }
    }
    /// <summary>
    /// Walks in reverse paint order, edges from last to first and then nodes, so the topmost object
    /// is offered the point first; every object is tested, and the result says whether any hit was
    /// collected.
    /// </summary>
    public bool HitTest(HitTestInfo hti)
    {
      for (int i = m_edges.Count - 1; i >= 0; i--)
      {
        m_edges[i].HitTest(hti);
      }
      for (int i = m_nodes.Count - 1; i >= 0; i--)
      {
        m_nodes[i].HitTest(hti);
      }
      return hti.ResultCount > 0;
    }
    
    /// <summary>
    /// A child is any node with greater Deepness whose absolute rectangle lies fully inside the
    /// parent's, so the parent itself never qualifies. Results come in reverse list order.
    /// </summary>
    public List<NodeObj> FindChilds(NodeObj parent)
    {
      List<NodeObj> childs = new List<NodeObj>();
      int deepness = parent.Styles.Deepness;
      for (int i = m_nodes.Count - 1; i >= 0; i--)
      {
        if (m_nodes[i].Styles.Deepness > deepness)
        {
          if (parent.AbsoluteRectangle.Contains(m_nodes[i].AbsoluteRectangle))
          {
            childs.Add(m_nodes[i]);
          }
        }
      }
      return childs;
    }
    /// <summary>
    /// Mirror of FindChilds: nodes with smaller Deepness whose rectangle contains the child's.
    /// </summary>
    public List<NodeObj> FindParents(NodeObj child)
    {
      List<NodeObj> parents = new List<NodeObj>();
      int deepness = child.Styles.Deepness;
      for (int i = m_nodes.Count - 1; i >= 0; i--)
      {
        if (m_nodes[i].Styles.Deepness < deepness)
        {
          if (m_nodes[i].AbsoluteRectangle.Contains(child.AbsoluteRectangle))
          {
            parents.Add(m_nodes[i]);
          }
        }
      }
      return parents;
    }
    #region Graph Theory
    /// <summary>
    /// These queries are deferred LINQ, so they reflect the edge list at the time they are
    /// enumerated.
    /// </summary>
    public IEnumerable<EdgeObj> EdgesIn(GraphObject node)
    {
        return m_edges.Where(x => x.Target == node);
    }
    public IEnumerable<EdgeObj> EdgesOut(GraphObject node)
    {
        return m_edges.Where(x => x.Source == node);
    }
    /// <summary>
    /// Union drops duplicates, so a self-loop edge is listed once.
    /// </summary>
    public IEnumerable<EdgeObj> EdgesInOut(GraphObject node)
    {
        return EdgesIn(node).Union(EdgesOut(node));
    }
    public IEnumerable<GraphObject> Predecessors(GraphObject node)
    {
        return m_edges.Where(x => x.Target == node).Select(x => x.Source);
    }
    public IEnumerable<GraphObject> Successors(GraphObject node)
    {
        return m_edges.Where(x => x.Source == node).Select(x => x.Target);
    }
    /// <summary>
    /// Union also removes repeats, so a node linked both ways to this one is listed once.
    /// </summary>
    public IEnumerable<GraphObject> Neighbors(GraphObject node)
    {
        return Predecessors(node).Union(Successors(node));
    }
  
    #endregion
  }
}
