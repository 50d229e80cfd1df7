/*
 * Groups assets as a styled object whose only style source is its parameter set. It has no parent,
 * children or style sheet.
 */
using Evdavik.Framework;
using Evdavik.Inventory;
using Evdavik.Properties;
using Evdavik.Sim;
using Evdavik.Styles;
using System;
using System.Collections.Generic;
namespace norlebex.Assets
{
    public class VermoegensGruppe:IStyledObject
    {
        private VermoegensParam m_param;

        public VermoegensParam Param
        {
            // Lazily creates the parameter set on first read, so this getter never returns null.
            get { return m_param == null ? m_param = new VermoegensParam() : m_param; }
            set { m_param = value; }
        }

        IStyledObject IStyledObject.GetParent()
        {
            return null;
        }

        IStyleClass IStyledObject.GetStyle()
        {
            // Returns the backing field directly, so it is null until Param has been read or set.
            return m_param;
        }

        IEnumerable<IStyledObject> IStyledObject.GetChilds()
        {
            return null;
        }

        IStyleSheet IStyledObject.GetSheet()
        {
            return null;
        }

        event ObjectChangedHandler IStyledObject.ParentChanged
        {
            add { throw new NotImplementedException(); }
            remove { throw new NotImplementedException(); }
        }

        event ObjectChangedHandler IStyledObject.SheetChanged
        {
            add { throw new NotImplementedException(); }
            remove { throw new NotImplementedException(); }
        }
    }
}
