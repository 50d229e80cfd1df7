/*
 * Holds the selection state of a tree view, which is a position string, a year string and two
 * flags, and raises PropertyChanged only when a setter really changes a value, so bound views
 * refresh on actual changes. TreeName combines the dependency flag and the position into a name,
 * or gives null while no position is set.
 */
using System;
using System.ComponentModel;

namespace norlebex.Risiken.MoveableTree
{
    public class MoveableTreeData : INotifyPropertyChanged
    {
        private String m_SelectedJAPosition;
        public String SelectedJAPosition
        {
            get { return m_SelectedJAPosition; }
            set 
            {
                // The comparison before assigning means setting the same value again raises no
                // event; strings compare by content here.
                if (value != m_SelectedJAPosition)
                {
                    m_SelectedJAPosition = value;
                    OnPropertyChanged("SelectedJAPosition");
                }
            }
        }
        
        private String m_SelectedJAYear;
        public String SelectedJAYear
        {
            get { return m_SelectedJAYear; }
            set 
            {
                if (value != m_SelectedJAYear)
                {
                    m_SelectedJAYear = value;
                    OnPropertyChanged("SelectedJAYear");
                }
            }
        }
   
        private bool m_RebuildTreeActivated = false;
        public bool RebuildTreeActivated
        {
            get { return m_RebuildTreeActivated; }
            set 
            {
                if (value != m_RebuildTreeActivated)
                {
                    m_RebuildTreeActivated = value;
                    OnPropertyChanged("RebuildTreeActivated");
                }
            }
        }
        
        private bool m_DependencyTreeSelected = false;
        public bool DependencyTreeSelected
        {
            get { return m_DependencyTreeSelected; }
            set 
            {
                if (value != m_DependencyTreeSelected)
                {
                    m_DependencyTreeSelected = value;
                    OnPropertyChanged("DependencyTreeSelected");
                }
            }
        }
	    
        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// Without subscribers this does nothing; otherwise every handler gets this object and the
        /// property name.
        /// </summary>
        protected void OnPropertyChanged(String key)
        {
            if (PropertyChanged != null)
                PropertyChanged(this, new PropertyChangedEventArgs(key));
        }

        public String TreeName
        {
            get
            {
                // TreeName does not use SelectedJAYear. For example, position "X1" gives
                // "Dependency_X1" when DependencyTreeSelected is true and "Formula_X1" when it is
                // false, while a null or empty position gives null.
                if (String.IsNullOrEmpty(m_SelectedJAPosition))
                    return null;
                else
                    return ( m_DependencyTreeSelected ? "Dependency_" : "Formula_") + m_SelectedJAPosition;
            }
        }
    }
}
