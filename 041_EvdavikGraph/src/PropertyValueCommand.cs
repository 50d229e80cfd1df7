/*
 * An undoable command that writes one named value through a PropertyProvider. In execute mode it
 * first reads the current value as the old one, undo mode writes that old value back, and any
 * other mode writes the new value again.
 */
using Evdavik.Properties;
using Evdavik.Undo;
using System;

namespace Evdavik.Graph
{
    /// <summary>
    /// setzt einen Wert auf eine Property
    /// </summary>
    public class PropertyValueCommand : TargetedCommand
    {
        public PropertyValueCommand(PropertyProvider target, string property, object newValue, int param)
            : base(target)
        {
            // Runs only after the base constructor has already received target.
            if (target == null)
                throw new ArgumentNullException("target");
            m_newValue = newValue;
            m_member = property;
        }
        /// <summary>
        /// Takes the old value from the caller instead of reading it, for a change already made,
        /// and sets the base mode to undo.
        /// </summary>
        public PropertyValueCommand(PropertyProvider target, string property, object oldValue, object newValue, int param)
            : this(target, property, newValue, param)
        {
            m_oldValue = oldValue;
            m_mode = commandmode.undo;
        }

        // Implementation of Command

        public override bool Execute(commandmode mode)
        {
            if (mode == commandmode.execute)
                m_oldValue = ((PropertyProvider)m_target).GetObject(m_member);
            object value = (mode == commandmode.undo) ? m_oldValue : m_newValue;
            ((PropertyProvider)m_target).SetObject(m_member, value);

            return true;
        }
        protected object m_newValue, m_oldValue;
        protected string m_member;

        /// <summary>
        /// Reads the current value as the new one; returns false when it equals the old value by
        /// object.Equals, two nulls included.
        /// </summary>
        public override bool InitFromExecuted()
        {
            m_newValue = ((PropertyProvider)m_target).GetObject(m_member);
            return !object.Equals(m_oldValue, m_newValue);
        }
    }
}
