/*
 * Turns successful binding round-trips of simple-bound controls into undo entries. When a binding
 * pushes a value into its control, the bound property's current value is remembered under its
 * member name. When the control later writes back to the data source, the property is read again.
 * If it changed, an already-executed "Edit" record with a ValueCommand is pushed onto UndoStack.
 * Moving to another current item clears the remembered values, so only write-backs after the
 * control was filled for that item are recorded.
 */
using System.Windows.Forms;
using System.Reflection;
using System.Collections.Generic;


namespace Evdavik.Undo
{
    /// <summary>
    /// Provides a simple mechanism for supporting undo commands that arise
    /// from changes to properties recognized by the binding mechanism of
    /// a .Net user interface component.  
    /// </summary>
    public class UndoPropertyChange
    {
        #region BindingSource and UndoStack setup

        public UndoPropertyChange(BindingSource bs)
        {
            AddSource(bs);
            m_oldvalues = new Dictionary<string, object>();
        }

        /// <summary>
        /// Subscribes this instance to the source's binding, data-source and current-item events.
        /// </summary>
        protected void AddSource(BindingSource bs)
        {
            bs.BindingComplete      += new BindingCompleteEventHandler(b_BindingComplete);
            bs.DataSourceChanged    += new System.EventHandler(m_bs_DataSourceChanged);
            bs.CurrentChanged       += new System.EventHandler(m_bs_CurrentChanged);
        }

        private void m_bs_CurrentChanged(object sender, System.EventArgs e)
        {
            // Old values belong to the previous item and must not be compared against the new one.
            m_oldvalues.Clear();
        }
    
        private void m_bs_DataSourceChanged(object sender, System.EventArgs e)
        {
        }
        
       
        private void b_BindingComplete(object sender, BindingCompleteEventArgs e)
        {
            if (e.BindingCompleteContext == BindingCompleteContext.ControlUpdate
                && e.BindingCompleteState == BindingCompleteState.Success)
            {
                // Reflection uses the runtime type of the current item and returns null when it
                // has no public property by that name.
                PropertyInfo propinfo =  e.Binding.BindingManagerBase.Current.GetType().GetProperty(e.Binding.BindingMemberInfo.BindingMember);

                if (propinfo != null)
                    m_oldvalues[e.Binding.BindingMemberInfo.BindingMember] = propinfo.GetValue(e.Binding.BindingManagerBase.Current, null);
            }
            
            // A write-back with no remembered value for this member is ignored.
            if (e.BindingCompleteContext == BindingCompleteContext.DataSourceUpdate
                    && e.BindingCompleteState == BindingCompleteState.Success)
            {
               PropertyInfo propinfo =  e.Binding.BindingManagerBase.Current.GetType().GetProperty(e.Binding.BindingMemberInfo.BindingMember);
               if (propinfo != null)
               {

                   object oldvalue;

                   if (m_oldvalues.TryGetValue(e.Binding.BindingMemberInfo.BindingMember, out oldvalue))
                   {
                       object newvalue = propinfo.GetValue(e.Binding.BindingManagerBase.Current, null);
                       
                       // Boxed values differ by reference even when equal, so Equals decides: two
                       // boxed 3s return early, while null changing to "a" is recorded.
                       if (oldvalue != newvalue)
                       {
                           if (oldvalue != null && oldvalue.Equals(newvalue)) return;  // these values are being compared atm
                           
                           m_UndoStack.AddExecutedCommand("Edit", new ValueCommand<object>(e.Binding.BindingManagerBase.Current, e.Binding.BindingMemberInfo.BindingMember, oldvalue, newvalue));
                       }
                   }
               }
            }
        }

        #endregion

        public CommandStack UndoStack { 
            get { return m_UndoStack; } 
            set { m_UndoStack = value;} 
        }


        /// <summary>
        /// Keyed by binding member name, so two bindings to the same member share one slot.
        /// </summary>
        protected Dictionary<string, object> m_oldvalues;

        CommandStack m_UndoStack;
    }
}
