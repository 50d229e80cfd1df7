using System.Drawing;
using System.Windows.Forms;
using Telerik.WinControls.UI;

namespace HistChart
{
    partial class Histogram3DControl
    {
        /// <summary>Layout: the result and alternative, the cut sliders (value, period, frequency) and the view sliders on top, the message below, the 3D chart filling the rest.</summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.TableLayoutPanel1 = new TableLayoutPanel { Dock = DockStyle.Top, AutoSize = true, ColumnCount = 6, RowCount = 3, BackColor = Color.Transparent };
            this.Label1 = new Label { Text = "Ergebnis", AutoSize = true, Anchor = AnchorStyles.Left };
            this.LabelAlternative1 = new Label { Text = "Alternative", AutoSize = true, Anchor = AnchorStyles.Left };
            this.label2 = new Label { Text = "Ansicht (Abstand, Höhe, Drehung)", AutoSize = true, Anchor = AnchorStyles.Left };
            this.label3 = new Label { AutoSize = true };
            this.radDropDownButton1 = new RadDropDownButton { Width = 220 };
            this.BoxAlternative1 = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 140 };
            this.trackRotation = new TrackBar { Width = 120, TickStyle = TickStyle.None };
            this.trackElevation = new TrackBar { Width = 120, TickStyle = TickStyle.None };
            this.trackInclination = new TrackBar { Width = 120, TickStyle = TickStyle.None };
            this.rangeX = new RadTrackBar { Width = 160 };
            this.rangeY = new RadTrackBar { Width = 160 };
            this.rangeZ = new RadTrackBar { Width = 160 };
            this.radLabel1 = new RadLabel { Text = "Bereich Wert", AutoSize = true };
            this.radLabel2 = new RadLabel { Text = "Bereich Zeit", AutoSize = true };
            this.radLabel3 = new RadLabel { Text = "Bereich Häufigkeit", AutoSize = true };
            this.radLabel4 = new RadLabel { AutoSize = true };
            this.lblMessage = new Label { Dock = DockStyle.Bottom, Height = 20, ForeColor = Color.DarkRed };
            this.graph3D1 = new Plot3D.Graph3D { Dock = DockStyle.Fill };
            this.SuspendLayout();
            var t = this.TableLayoutPanel1;
            t.Controls.AddRange(new Control[] { Label1, radDropDownButton1, LabelAlternative1, BoxAlternative1, label3, radLabel4 });
            t.Controls.Add(radLabel1, 0, 1); t.Controls.Add(rangeX, 1, 1); t.Controls.Add(radLabel2, 2, 1); t.Controls.Add(rangeY, 3, 1); t.Controls.Add(radLabel3, 4, 1); t.Controls.Add(rangeZ, 5, 1);
            t.Controls.Add(label2, 0, 2); t.Controls.Add(trackInclination, 1, 2); t.Controls.Add(trackElevation, 3, 2); t.Controls.Add(trackRotation, 5, 2);
            this.BoxAlternative1.SelectedIndexChanged += this.BoxAlternative1_SelectedIndexChanged;
            this.trackElevation.ValueChanged += this.trackElevation_ValueChanged;
            this.trackInclination.ValueChanged += this.trackInclination_ValueChanged;
            this.trackRotation.Validated += this.trackRotation_Validated;
            // value range = X cut, time range = Y cut, frequency range = Z cut (the handlers' names are the older ones)
            this.rangeX.RangeValueChanged += this.rangeInclination_RangeValueChanged;
            this.rangeY.RangeValueChanged += this.rangeElevation_RangeValueChanged;
            this.rangeZ.RangeValueChanged += this.rangeRotation_RangeValueChanged;
            this.Controls.Add(this.graph3D1);
            this.Controls.Add(this.lblMessage);
            this.Controls.Add(this.TableLayoutPanel1);
            this.Name = "Histogram3DControl";
            this.Size = new Size(900, 640);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
