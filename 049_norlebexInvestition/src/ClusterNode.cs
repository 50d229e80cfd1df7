/*
 * Node for one cluster of a park that keeps its text in step with the cluster's name. All such
 * nodes share one form: control() creates it once, and ToForm loads this node's park and cluster
 * into it, so control() must run before ToForm.
 */
using System.ComponentModel;
using System.Windows.Forms;
using Evdavik.Nodes;
using Evdavik;
using NavBase;

namespace norlebex.Investition {
    public class ClusterNode : FormNode {
      /// <summary>
      /// Static, so every ClusterNode reuses the same FormCluster.
      /// </summary>
      static FormCluster m_form;
      Cluster            m_cluster;
      Windpark           m_park;

      public ClusterNode(Cluster cluster, Windpark park) {
        m_cluster = cluster;
        m_park    = park;
        Text      = cluster.name;
        cluster.PropertyChanged += cluster_PropertyChanged;
      }

      void cluster_PropertyChanged(object sender, PropertyChangedEventArgs e) {
        // Other property changes leave the node text and the heading as they are.
        if (e.PropertyName == "name") {
          Text = m_cluster.name;
          Central.Instance.Get<NavBase.Program>(NavBase.Program.ProgramKey).UpdateHeading();
        }
      }

      public override Control control()
        => m_form ?? (m_form = new FormCluster());

      public override void ToForm()
        => m_form.SetData(m_park, m_cluster);

      public Cluster Cluster
        => m_cluster;

    }
}
