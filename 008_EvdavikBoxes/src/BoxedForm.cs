/*
 * Builds a vertical stack of collapsible boxes from an input form description. Each box holds
 * either the single control created by the binding manager or a two-column panel of labelled
 * controls, and all boxes share one property data table built from the provider template. The
 * constructor validates the form and wires the data and control-creation events. Boxes are created
 * only when the control loads, and the data source is set after them. Captions are rebuilt on
 * collapse or expand, on culture change and after a new object is set, and FormatBoxCaption
 * subscribers can override the text.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;

using Evdavik.Properties;
using Evdavik.Basics;

namespace Evdavik.Boxes {
  public partial class BoxedForm : UserControl, ICultureChanged{

    public delegate void CreatePropertyControlHandler(string InputFormName, PropertyBindingInformation pbi, PropertyValueTemplate pvt);
    public delegate void FormatBoxCaptionHandler(string InputFormName, BoxCaptionArgs bca);
    protected PropertyDataTable m_data;
    protected InputForm m_form;

    /// <summary>
    /// Relays the manager's control-creation notification and adds this form's name as the first
    /// argument.
    /// </summary>
    private void OnManager_CreateControl(PropertyBindingInformation pbi, PropertyValueTemplate pvt) {
      if (CreatePropertyControl != null)
        CreatePropertyControl(m_form.name, pbi, pvt);
    }

    public event CreatePropertyControlHandler CreatePropertyControl;
    public event FormatBoxCaptionHandler FormatBoxCaption;
    public string InputFormName {
      get {
        return m_form.name;
      }
    }
    public PropertyBindingManager Manager {
      get {
        return m_data.Manager;
      }
    }
    /// <summary>
    /// Throws NotSupportedException when the form uses lines, and ArgumentException when boxes is
    /// null or empty.
    /// </summary>
    public BoxedForm(InputForm form, ProviderTemplate templ) {
      InitializeComponent();
      if (form.lines != null) {
        throw new NotSupportedException("this class handles only boxed input");
      };
      if (form.boxes == null) {
        throw new ArgumentException("no boxes specified");
      }
      else {
        if (form.boxes.Length == 0) {
          throw new ArgumentException("no boxes specified");
        }
      }
      m_data = new PropertyDataTable(templ);
      m_data.DataColumnChanged += OnDataColumnChanged;
      m_data.Manager.CreateControl += OnManager_CreateControl;
      m_form = form;

      // Registers for culture changes, which reach OnCultureChanged and refresh every caption.
      ResourceCulture.Handle(this);
    }
    protected override void OnLoad(EventArgs e) {
      base.OnLoad(e);
      // Docking lays out later-added Top-docked controls above earlier ones, so adding the boxes
      // in reverse puts boxes[0] at the top.
      for (int i = m_form.boxes.Length - 1; i >= 0; i--) {
        CreateBox(m_data.Manager, m_form.boxes[i]);
      }
      // Runs only after every box and its input controls exist.
      m_data.SetDataSource();
    }

    public void OnCultureChanged() {
      UpdateAllCaptions();
    }
    /// <summary>
    /// Only CollapseBox children are refreshed, and each one finds its InputBox by name.
    /// </summary>
    protected void UpdateAllCaptions() {
      foreach (Control ctl in Controls) {
        if (ctl is CollapseBox) {
          SetCaption(ctl as CollapseBox);
        }
      }
    }
    public void SetObject(PropertyProvider obj) {
      m_data.SetObject(obj);
      UpdateAllCaptions();
    }

    /// <summary>
    /// A box with no lines throws after the CollapseBox is built but before it is added to
    /// Controls.
    /// </summary>
    private void CreateBox(PropertyBindingManager manager, InputBox box) {
      CollapseBox cb = new CollapseBox();
      InputCaption ibc= box.CurrentCaption;
      cb.Resizable = box.Resizable;
      cb.Name = box.name;
      SetCaption(cb, box);
      cb.CollapsedChanged += OnCollapsedChanged;
      if (box.Lines == null || box.Lines.Length == 0) {
        throw new ArgumentException("box has no lines");
      }
      else {
        // With one line, the manager's control is used directly; with two or more lines, a
        // PropertyPanel gets one row per line.
        if (box.Lines.Length == 1) {
          PropertyBindingInformation pbi = manager.CreateInputControl(box.Lines[0]);
          cb.ChildControl = pbi.Control;
        }
        else {
          PropertyPanel p = new PropertyPanel(box.Lines, m_data.Template, manager);
          p.MinimumSize = new Size(50, 20);
          p.Size = new Size(1000, 50);
          p.Margin = new Padding(5);
          cb.ChildControl = p;
        }
      }
      // Two images are added, plus first and then minus.
      cb.Designer.AddImage(Evdavik.BaseCtrl.Properties.Resources.CollapsePlus);
      cb.Designer.AddImage(Evdavik.BaseCtrl.Properties.Resources.CollapseMinus);
      cb.Dock = DockStyle.Top;
      Controls.Add(cb);
      cb.Collapse(box.Collapsed);
    }

    /// <summary>
    /// Returns the child of the first CollapseBox whose Name equals key, or null if none matches.
    /// </summary>
    public Control BoxClientByName(string key) {
      foreach (Control ctl in Controls) {
        if ((ctl is CollapseBox) && (ctl as CollapseBox).Name == key)
          return (ctl as CollapseBox).ChildControl;
      }
      return null;
    }


    /// <summary>
    /// A handler that sets Handled supplies the caption as it is. Otherwise the collapsed or
    /// uncollapsed format is filled from arg1 to arg3. For example, "Total {0}" with arg1 "5" gives
    /// "Total 5". With no caption, the box name is shown.
    /// </summary>
    protected void SetCaption(CollapseBox cb, InputBox ib) {
      InputCaption caption;

      if (FormatBoxCaption != null) {
        BoxCaptionArgs args = new BoxCaptionArgs() { BoxName = ib.name, Handled = false, Collapsed=cb.Collapsed, formatter=m_data.Formatter};
        FormatBoxCaption(m_form.name, args);
        if (args.Handled) {
          cb.Text = args.Caption;
          return;
        }
      }
      caption = ib.CurrentCaption;
      if (caption != null) {
        cb.Text = String.Format(m_data.Formatter, (cb.Collapsed) ? caption.collapsed : caption.uncollapsed, caption.arg1, caption.arg2, caption.arg3);
      }
      else
        cb.Text = ib.name;
    }
    /// <summary>
    /// Matches boxes by cb.Name. With duplicate names, the last match wins, and with no match the
    /// caption is left unchanged.
    /// </summary>
    protected void SetCaption(CollapseBox cb,string ib) {
      InputBox found = null;
      for (int i = 0; i < m_form.boxes.Length; i++) {
        if (m_form.boxes[i].name == cb.Name) {
          found = m_form.boxes[i];
        }
     }
      if (found != null)
        SetCaption(cb,found);
    }

    /// <summary>
    /// Tolerates null because callers pass results of as-casts.
    /// </summary>
    protected void SetCaption(CollapseBox cb) {
      if (cb != null) {
        SetCaption(cb, cb.Name);
      }
    }
    #region callbacks

    protected virtual void OnCollapsedChanged(object sender, EventArgs e) {
      SetCaption(sender as CollapseBox);
    }

    /// <summary>
    /// The default ignores the change and returns false, and subclasses may override it.
    /// </summary>
    public virtual bool OnDataColumnChanged(string ColumnName, PropertyProvider obj, DataRow row) {
      return false;
    }

    #endregion


  }
}
