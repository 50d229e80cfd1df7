/*
 * Shows a wind park form and mirrors the park's scenarios as child tree nodes. Setting a document
 * wraps the park content, subscribes to its scenario list and rebuilds the children. Later
 * additions and deletions insert or remove a child at the same index. The form is built on first
 * request, and clicking a scenario there selects the matching child node.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;

using Evdavik.Nodes;
using Evdavik.Infrastructure.Attributes;
using Evdavik.BaseData;
using Evdavik.Parameter;
using System.ComponentModel.Design;

namespace norlebex.Wind
{
    [Node("Windpark", "Windpark")]
    public class ParkNode : FormNode
    {
        /// <summary>
        /// Null until control() first builds it.
        /// </summary>
        private FormPark m_form;
        private FastWrap<Windpark> m_park;

        public ParkNode()
        {
        }

        public override Control control()
        {
            // Creating the form only once also keeps the click handler from being attached twice.
            if (m_form == null)
            {
                m_form = new FormPark();
                m_form.SzenarioClicked
                    += new FormPark.SzenarioClickedHandler(m_form_SzenarioClicked);
            }
            
            return m_form;
        }

        protected void m_form_SzenarioClicked(Szenario szenario)
        {
            foreach (Object o in Nodes)
            {
                // Matches by reference, and assumes every child is a SzenarioNode.
                if ((object)((SzenarioNode)o).Szenario == (object)szenario)
                {
                    this.TreeView.SelectedNode = (TreeNode)o;
                }
            }
        }

        protected override void OnSetDocument()
        {
            base.OnSetDocument();

            m_park = new FastWrap<Windpark>(m_document, "NORLEBEX.Wind");
            
            m_park.Content.Szenarien.ListChanged +=
                new ListChangedEventHandler(Szenarien_ListChanged);

            // Clearing first stops a repeated document set from duplicating children.
            Nodes.Clear();
 
            foreach (Szenario s in m_park.Content.Szenarien)
            {
                Nodes.Add(new SzenarioNode(s, m_park.Content));
            }
        }

        void Szenarien_ListChanged(object sender, ListChangedEventArgs e)
        {
            if (e.ListChangedType == ListChangedType.ItemAdded)
            {
                // Inserting at the list's index keeps node order equal to list order, e.g. a
                // scenario added at index 2 becomes the third child.
                Nodes.Insert(
                    e.NewIndex, 
                    new SzenarioNode(
                        m_park.Content.Szenarien[e.NewIndex],
                        m_park.Content
                        )
                    );
                return;
            }

            if (e.ListChangedType == ListChangedType.ItemDeleted)
            {
                // For deletions, NewIndex holds the removed item's former position.
                Nodes.RemoveAt(e.NewIndex);
                return;
            }

            if (e.ListChangedType == ListChangedType.ItemMoved)
            {
                throw new NotSupportedException();
            }
        }

        public override void ToForm()
        {
            base.ToForm();

            ((FormPark)control()).SetData(m_park.Content);
        }
    }
}
