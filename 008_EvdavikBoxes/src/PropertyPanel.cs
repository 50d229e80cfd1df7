/*
 * Lays out one row per input line in a two-column table. Autosized labels sit in column 0, and the
 * manager's controls fill the remaining width in column 1. Initialize can be run again because it
 * disposes existing children first. Each label stores its member name behind an "L" prefix, so a
 * culture change can reformat the text with the template formatter.
 */
using System;
using System.Windows.Forms;
using Evdavik.Properties;
using Evdavik.Basics;

namespace Evdavik.Boxes {
  public partial class PropertyPanel : TableLayoutPanel, ICultureChanged {
    protected TemplateFormatter m_formatter;

    public PropertyPanel() {
      InitializeComponent();
      ResourceCulture.Handle(this);
    }
    public PropertyPanel(InputLine[] lines, ProviderTemplate template, PropertyBindingManager manager) : this() {
      Initialize(lines, template, manager);
    }
    public void Initialize(InputLine[] lines, ProviderTemplate template, PropertyBindingManager manager) {
      ColumnStyles.Clear();
      RowStyles.Clear();
      // Disposing a child removes it from Controls, so this loop ends.
      while (Controls.Count > 0) {
        Controls[0].Dispose();
      }
      Controls.Clear();
      ColumnStyles.Add(new ColumnStyle(SizeType.AutoSize));
      ColumnStyles.Add(new ColumnStyle(SizeType.Percent, 100.0F));
      m_formatter = new TemplateFormatter(template);
      foreach (InputLine i in lines) {
        Label l = new Label() { Text = String.Format(m_formatter, "{0}", i.membername), AutoSize = true, Margin = new Padding(1, 3, 1, 1), Name = "L" + i.membername };
        Controls.Add(l);
        PropertyBindingInformation pbi = manager.CreateInputControl(i);
        // Throws and names the line's label, leaving earlier rows in place.
        if (pbi.Control == null) {
          throw new InvalidOperationException(String.Format("Control for Property {0} could not be created", i.label));
        }
        pbi.Control.Margin = new Padding(1);
        Controls.Add(pbi.Control);
        RowStyles.Add(new RowStyle(SizeType.AutoSize));
      }
    }

    /// <summary>
    /// Reads the label in column 0 of each row. For example, "LWidth" becomes "Width" and is
    /// formatted again.
    /// </summary>
    public void OnCultureChanged() {
      for (int i = 0; i < RowStyles.Count; i++) {
        Control label = GetControlFromPosition(0, i);
        if (label != null) {
          label.Text = String.Format(m_formatter, "{0}", label.Name.Substring(1));
        }
      }
    }
  }
}
