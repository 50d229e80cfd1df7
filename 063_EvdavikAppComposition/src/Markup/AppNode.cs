/*
 * Holds one node of an app composition markup tree: its display text, flags, child nodes and
 * switches. Label, Report and ImageKey raise PropertyChanged when set. The subtree can be
 * flattened into a list or an ID-keyed dictionary, visiting each node before its children.
 */
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics;

namespace Evdavik.AppComposition.Markup
{
    [DebuggerDisplay("AppNode {ID} {Label}")]
    public class AppNode : INotifyPropertyChanged
    {
        #region Properties    

        public string NodeType { get; set; }

        private string m_id;
        
        public string ID 
        {
            // With no explicit id, the ID falls back to NodeType, so two untagged nodes of type
            // "Step" both report ID "Step".
            get { return string.IsNullOrEmpty(m_id) ? NodeType : m_id; }
            set { m_id = value; }
        }

        public string Header { get; set; }

        public string Info { get; set; }

        private string m_Label;

        public string Label
        {
            get { return m_Label; }
            set
            {
                m_Label = value;
                // The event is raised on every assignment, even when the new value equals the old
                // one.
                this.PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(Label)));
            }
        }

        private string m_Report;
        
        public string Report
        {
            get { return m_Report; }
            set
            {
                m_Report = value;
                this.PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(Report)));
            }
        }

        public string ButtonText { get; set; }

        public string HelpPage { get; set; }

        private string m_ImageKey { get; set; }
        public string ImageKey
        {
            get { return m_ImageKey; }
            set
            {
                m_ImageKey = value;
                this.PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(nameof(ImageKey)));                
            }
        }

        public bool Disabled;
        public bool Grayed;

        public List<AppNode> ChildNodes;
        public List<AppNodeSwitch> Switches;
        #endregion

        #region Constructor
        /// <summary>
        /// Both lists are created here so traversal can walk ChildNodes without a null check.
        /// </summary>
        public AppNode()
        {
            ChildNodes = new List<AppNode>();
            Switches   = new List<AppNodeSwitch>(); 
        }
        #endregion

        #region INotifyPropertyChanged
        public event PropertyChangedEventHandler PropertyChanged;
        #endregion

        #region Methods
        /// <summary>
        /// Adds this node, then its descendants depth-first, to the caller's list without clearing
        /// it.
        /// </summary>
        public void GetNodeList(List<AppNode> list)
        {
            list.Add(this);

            foreach (AppNode child in ChildNodes)
                child.GetNodeList(list);
        }

        /// <summary>
        /// The first node seen for an ID is kept in dict, and later ones go to doubles instead of
        /// replacing it. For root A with children B and a second A, dict holds A and B, and doubles
        /// holds the second A.
        /// </summary>
        public void GetNodeDictionary(Dictionary<string, AppNode> dict, List<AppNode> doubles)
        {
            if (dict.ContainsKey(this.ID))
            {
                doubles.Add(this);                
            }
            else
            {
                dict.Add(this.ID, this);
            }

            foreach (AppNode child in ChildNodes)
                child.GetNodeDictionary(dict, doubles);
        }
        #endregion
    }
}
