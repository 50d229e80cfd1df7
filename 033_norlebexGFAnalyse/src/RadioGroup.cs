/*
 * RadioGroup is a transparent panel holding a row of equal-sized radio buttons. Each button is
 * bound to its position number, and check gets or sets that number. BranchenAntwort stores one
 * industry answer per question number and business field.
 */
using Evdavik;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Xml.Serialization;
using Evdavik.BaseCtrl;
using Microsoft.VisualBasic.CompilerServices;

namespace norlebex.GFAnalyse
{
  public class RadioGroup : Panel
  {
    private RadioCollection<int> radio;

    public object check
    {
      get { return radio.check; }
      // Any value that VB's Conversions.ToInteger accepts can be assigned, for example the string
      // "2".
      set { radio.check = Conversions.ToInteger(value); }
    }


    public RadioGroup()
      : base() {
      InitializeComponent();
    }

    public void Initialize(int number, Size sz) {
      Size = new Size(number * sz.Width, sz.Height);
      // Disposing a control removes it from Controls, so this loop empties the panel before a
      // rebuild.
      while (Controls.Count > 0)
        Controls[0].Dispose();
      Controls.Clear();
      radio = new RadioCollection<int>();
      RadioButton[] btn = new RadioButton[number];
      for (int i = 0; i < number; i++) {
        // With number 5 and sz 30×20, the panel becomes 150×20 and the buttons start at x = 2, 32,
        // 62, 92 and 122.
        btn[i] = new RadioButton() {
          Size = new Size(sz.Width, sz.Height),
          Location = new Point(i * sz.Width + 2, 0),
          BackColor = Color.Transparent,
          Anchor = AnchorStyles.Top | AnchorStyles.Left
        };
        // Button i is registered with value i, so check runs from 0 to number − 1.
        radio.add(btn[i], i);
      }
      Controls.AddRange(btn);
      // Raising the background-colour change lets the newly added buttons pick up the panel's
      // background.
      this.OnBackColorChanged(new EventArgs());
    }
    private void InitializeComponent() {
      this.BackColor = Color.Transparent;
      this.Size = new Size(150, 40);
    }
  }

  /// <summary>
  /// Enthält Antwortnummer zur Frage mit Nummer nr
  /// </summary>
  [XmlType("branchenantwort")]
  public class BranchenAntwort
  {
    [XmlAttribute("nr")]
    public string Nr { get; set; }
    [XmlAttribute("antwort")]
    public int Antwort { get; set; }

    [XmlAttribute("sgf")]
    public int SGF { get; set; }

    [XmlIgnore()]
    public string Group
    {
      get
      {
        // The group is the text before the first dot: "3.1.2" gives "3", and "4" gives "4".
        int i=Nr.IndexOf('.');
        if (i >= 0)
          return Nr.Substring(0, i);
        else
          return Nr;
      }
    }

    public BranchenAntwort() {
      Nr = "";
      // Both -1 defaults mark an answer not yet tied to a business field or an option.
      this.SGF = -1;
      this.Antwort = -1;
    }

    public BranchenAntwort(int sgf, string nr, int antwort) {
      this.SGF = sgf;
      Nr = nr;
      Antwort = antwort;
    }
  }
}
