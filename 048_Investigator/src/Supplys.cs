/*
 * Exposes parameter values as a ParameterSet. ExternalSupply copies an object's public instance
 * property values into the set. When the object raises change notifications, it keeps those copies
 * current and re-raises the events with itself as sender.
 */
using System.ComponentModel;
using System.Reflection;

namespace Investigator
{
    public class Supplys : ParameterSet
    {
        public Supplys()
        { }
        public  bool ContainsKey(string param)
        {
            return m_param.ContainsKey(param);
        }
    }
    
    public class ExternalSupply : Supplys
    {
        public object m_external;
        public ExternalSupply(object external)
        {
            m_external = external;

            if (m_external is INotifyPropertyChanged)
            {
                (m_external as INotifyPropertyChanged).PropertyChanged += ExternalSupply_PropertyChanged;
            }
            if (m_external is INotifyPropertyChanging)
            {
                (m_external as INotifyPropertyChanging).PropertyChanging += ExternalSupply_PropertyChanging;
            }

            foreach (var p in m_external.GetType().GetProperties(BindingFlags.Instance | BindingFlags.Public | BindingFlags.GetProperty | BindingFlags.SetProperty))
            {
                // The snapshot is taken once here; later changes arrive only through
                // PropertyChanged.
                m_param[p.Name] = p.GetValue(m_external, null);
            }
        }

        void ExternalSupply_PropertyChanging(object sender, PropertyChangingEventArgs e)
        {
            // Only forwards the event; the stored entry keeps the old value until PropertyChanged
            // arrives.
            OnItemPropertyChanging(this, e);
        }

        void ExternalSupply_PropertyChanged(object sender, PropertyChangedEventArgs e)
        {
            // Rereads the named property by reflection before notifying, so listeners find the new
            // value in the set.
            m_param[e.PropertyName] = m_external.GetType().GetProperty(e.PropertyName).GetValue(m_external, null);
            OnItemPropertyChanged(this, e);
        }
    }
}
