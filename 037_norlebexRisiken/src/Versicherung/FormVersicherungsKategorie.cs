/*
 * Scrollable list of editable lines for the insurances of one category, with a button below them
 * for adding another. SetData binds a list of Versicherung objects, the risks and a currency; the
 * private length property keeps exactly one LineVersicherung per insurance by creating or
 * disposing line controls. The add and delete handlers change the bound list, rebind it through
 * SetData and raise VInsert or VDelete with the affected index.
 */
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Formatting;
// using Evdavik.Formular;
using Evdavik.Services;
using teldarel.data;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

namespace norlebex.Risiken.Versicherung
{
  public class FormVersicherungsKategorie : BaseControl
  {
    #region Fields
    FlatButton<object> newbutton;

    int kategorie;
    List<LineVersicherung> lines;
    List<teldarel.data.Versicherung> vv;
    IEnumerable<Risiko> risiken;
    INumberConvertible<double> m_cur;
    private System.ComponentModel.IContainer components = null;
    #endregion Fields

    public delegate void VInsertEventHandler(int index, teldarel.data.Versicherung v);
    public event VInsertEventHandler VInsert;
    public delegate void VDeleteEventHandler(int index, teldarel.data.Versicherung v);
    public event VDeleteEventHandler VDelete;

    public FormVersicherungsKategorie(int kategorie)
    {
      InitializeComponent();
      this.kategorie = kategorie;

      var translator = _CentralServices.Translator(Evdavik.Central.Instance);
      newbutton = new FlatButton<object>(translator["Vers.Neu"], null, 20, 60, 40, 24, 0);
      newbutton.Click += newbutton_Click;
      Controls.Add(newbutton);
      lines = new List<LineVersicherung>();
    }

    /// <summary>
    /// Requires SetData first, since vv is used. The line is created before the insurance is added,
    /// so VInsert receives index length - 1 for the new entry, which runs from today for one year.
    /// </summary>
    void newbutton_Click(object sender, EventArgs e)
    {
      length++;
      var v = new teldarel.data.Versicherung() { kategorie = kategorie, beginn = DateTime.Today, ende = DateTime.Today.AddYears(1) };
      vv.Add(v);
      if (VInsert != null) VInsert(length - 1, v);
      if (m_cur != null) lines[length - 1].SetCurrency(m_cur);
      GetData();
      SetData(vv, risiken, m_cur);
    }

    /// <summary>
    /// Removing from vv and rebinding drops the last line control, and the remaining insurances
    /// shift up into the lines before it. VDelete is raised only after the list is rebound.
    /// </summary>
    void Delete_Click(int index, teldarel.data.Versicherung v)
    {
      GetData();
      vv.Remove(v);
      SetData(vv, risiken, m_cur);
      if (VDelete != null) VDelete(index, v);
    }

    /// <summary>
    /// Reads each line's Versicherung property and discards the value; any effect lies in that
    /// property.
    /// </summary>
    public void GetData()
    {
      foreach (var l in lines)
      {
        var v = l.Versicherung;
      }
    }

    private void SetCurrency(INumberConvertible<double> cur)
    {
      m_cur = cur;
      for (int i = 0; i < lines.Count; i++)
        lines[i].SetCurrency(cur);
    }

    #region Methoden
    public void SetData(List<teldarel.data.Versicherung> vv, IEnumerable<Risiko> risiken, INumberConvertible<double> cur)
    {
      SetCurrency(cur);
      this.vv = vv;
      this.risiken = risiken;
      // Setting length first makes lines hold exactly vv.Count controls before the loop indexes
      // them.
      length = vv.Count;
      for (int i = 0; i < vv.Count; i++)
      {
        lines[i].Versicherung = vv[i];
        // Copied to a local so each deferred query captures its own insurance instead of the
        // shared loop index, which would equal vv.Count when the query runs.
        var vi = vv[i];
        lines[i].Risiken = from r in risiken where r.HasVersicherung(vi) select r;
      }
    }
    #endregion Methoden

    #region Eigenschaften
    private int length
    {
      set
      {
        if (value != lines.Count)
        {
          int i;
          int l = lines.Count;
          if (value > l)
          {
            for (i = l; i < value; i++)
            {
              LineVersicherung l1 = new LineVersicherung(kategorie, i);
              // Lines stack with 5 pixels between them, offset by AutoScrollPosition so they land
              // in place while the control is scrolled.
              l1.Location = new System.Drawing.Point(AutoScrollPosition.X + 8, AutoScrollPosition.Y + i * (l1.Height + 5));
              l1.SetCurrency(m_cur);
              Controls.Add(l1);
              lines.Add(l1);
              l1.VDelete += Delete_Click;
            }
          }
          else
          {
            for (i = value; i < l; i++)
            {
              Controls.Remove(lines[i]);
              lines[i].VDelete -= Delete_Click;
              lines[i].Dispose();
            }
            // Controls are detached, unsubscribed and disposed before their entries are removed
            // from the list.
            lines.RemoveRange(value, lines.Count - value);
          }
          if (value > 0)
          {
            // The add button sits 15 pixels below the last line, or at the top when there are no
            // lines.
            newbutton.Top = lines[value - 1].Bottom + 15;
          }
          else
          {
            newbutton.Top = 0;
          }
        }
      }
      get
      {
        return lines.Count;
      }
    }
    #endregion Eigenschaften

    protected override void Dispose(bool disposing)
    {
      if (disposing && components != null)
        components.Dispose();
      base.Dispose(disposing);
    }

    private void InitializeComponent()
    {
      SuspendLayout();
      AutoScaleDimensions = new System.Drawing.SizeF(12F, 25F);
      AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      AutoScroll = true;
      Name = "FormVersicherungsKategorie";
      ResumeLayout(false);
    }
  }
}
