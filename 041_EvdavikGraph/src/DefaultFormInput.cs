/*
 * Shows a property form for a selected graph object and records each edit to a column known to the
 * form's template on the given undo stack, as a "Set" command. Edits that arrive while the stack
 * reports InAction are not recorded.
 */
using Evdavik.Boxes;
using Evdavik.Properties;
using Evdavik.Undo;
using System.Data;
using System.Windows.Forms;

namespace Evdavik.Graph
{
  public class DefaultFormInput : BoxedForm, IGraphForm
  {
    protected string m_pagename;
    protected CommandStack m_undo;

    /// <summary>
    /// A null undo stack is rejected here, so m_undo is never null in the other members.
    /// </summary>
    public DefaultFormInput(ProviderTemplate jt, InputForm form, CommandStack undo) : base(form, jt)
    {
      this.Dock = DockStyle.Fill;
      if (undo == null) throw new System.ArgumentNullException("DefaultFormInput.undo");
      m_undo = undo;
      m_pagename = "Eigenschaften";
    }

    /// <summary>
    /// Binds the form to the object, then hands the number formatter to the property manager.
    /// </summary>
    public virtual void Select(GraphObject obj, teldarel.common.NumberFormatter nf)
    {
      SetObject(obj);
      Manager.SetFormatProvider(nf);
    }

    string IGraphForm.PageName { get { return m_pagename; } }

    public void OnCultureChanged()
    {
    }

    /// <summary>
    /// Returns true only for columns found in the template. For those columns the new row value is
    /// wrapped in a PropertyValueCommand, unless the stack is already in an action. Other columns
    /// return false and add nothing.
    /// </summary>
    public override bool OnDataColumnChanged(string ColumnName, Evdavik.Properties.PropertyProvider obj, DataRow row)
    {
      if (m_data.Template.GetTemplate(ColumnName) != null)
      {
        if (!m_undo.InAction)
          m_undo.AddCommand("Set", new PropertyValueCommand(obj, ColumnName, row[ColumnName], 0));
        return true;
      }
      return false;
    }
  }
}
