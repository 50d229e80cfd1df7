/*
 * Builds an MSAGL Graph, laid out left to right, from named parameters and their dependencies. In
 * full mode every used parameter becomes a node, and edges come from each item's DependsFrom.
 * Otherwise only rootobject and what it depends on, recursively, are added. CreateNode and
 * NodeAttributes are the override points subclasses use to style or replace nodes.
 */
using Microsoft.Msagl.Drawing;
using System.Collections.Generic;

namespace Investigator
{
    public class GraphCreator
    {

        Dictionary<string, IParameter> m_items;
        IEnumerable<IParameter> m_used;
        public bool ShowAll { get; set; }

        public string rootobject { get; set; }

        public Microsoft.Msagl.Drawing.DelegateToOverrideNodeRendering DrawNodeDelegate { get; set; }

        public GraphCreator(Dictionary<string, IParameter> items, IEnumerable<IParameter> used) : base()
        {
            m_items = items;
            m_used = used;
            ShowAll = true;
        }

        public Graph CreateGraph()
        {


            Graph graph = new Graph("graph");
            graph.Attr.LayerDirection = LayerDirection.LR;

            if (ShowAll || rootobject == null)
            {
                foreach (var p in m_used)
                {
                    CreateNode(graph, p);

                }

                foreach (var p in m_items.Values)
                {
                    // Items whose names start with _pred_ receive no incoming edges here. A
                    // dependency in group Vorjahr is drawn from the node named _pred_ plus its
                    // item, so item x reaches p through _pred_x. Edges appear only between nodes
                    // created from m_used, and dependencies in other groups are ignored.
                    if (!p.name.StartsWith("_pred_"))
                    {
                        foreach (var d in p.DependsFrom())
                        {
                            if (d.Group == null && graph.NodeMap.ContainsKey(d.item) && graph.NodeMap.ContainsKey(p.name))
                            {
                                graph.AddEdge(d.item, p.name);
                            }
                            if (d.Group == "Vorjahr" && graph.NodeMap.ContainsKey("_pred_" + d.item) && graph.NodeMap.ContainsKey(p.name))
                            {
                                graph.AddEdge("_pred_" + d.item, p.name);
                            }
                        }
                    }
                }
            }
            else
            {
                CreateDepNode(graph, rootobject);
            }

            return graph;
        }

        protected virtual Node CreateNode(Graph graph, IParameter p)
        {
            var n = graph.AddNode(p.name);
            n.DrawNodeDelegate = this.DrawNodeDelegate;
            {
                NodeAttributes(p, n.Attr);

            }
            return n;
        }

        protected virtual void NodeAttributes(IParameter p, NodeAttr node)
        {
        }

        /// <summary>
        /// Unknown keys add nothing. The node is added before its dependencies are visited, so a
        /// cycle stops at a name already in NodeMap instead of recursing forever.
        /// </summary>
        private void CreateDepNode(Graph graph, string key)
        {
            IParameter p;
            if (m_items.TryGetValue(key, out p))
            {
                CreateNode(graph, p);

                foreach (var d in p.DependsFrom())
                {
                    if (d.Group == null && graph.NodeMap.ContainsKey(p.name))
                    {
                        if (!graph.NodeMap.ContainsKey(d.item))
                            CreateDepNode(graph, d.item);
                        graph.AddEdge(d.item, p.name);
                    }

                    if (d.Group == "Vorjahr" && graph.NodeMap.ContainsKey(p.name))
                    {

                        string n = "_pred_" + d.item;

                        // The _pred_ node is created only if an item with that name exists; the
                        // edge is added either way.
                        if (!graph.NodeMap.ContainsKey(n) && m_items.TryGetValue(n, out IParameter parametern))
                            CreateNode(graph, parametern);


                        graph.AddEdge(n, p.name);                        
                    }
                }
            }
        }




    }
}
