using System.Drawing;
using System.Windows.Forms;

namespace CorrChart
{
    partial class Correlation3DControl
    {
        /// <summary>Layout: the choice of both results (year, alternative) and the view/cut sliders on top, the message below, the 3D chart filling the rest.</summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.TableLayoutPanel1 = new TableLayoutPanel { Dock = DockStyle.Top, AutoSize = true, ColumnCount = 8, RowCount = 4, BackColor = Color.Transparent };
            this.Label1 = new Label { Text = "Ergebnis 1", AutoSize = true, Anchor = AnchorStyles.Left };
            this.label2 = new Label { Text = "Ergebnis 2", AutoSize = true, Anchor = AnchorStyles.Left };
            this.LabelJahr1 = new Label { Text = "Jahr", AutoSize = true, Anchor = AnchorStyles.Left };
            this.label3 = new Label { Text = "Jahr", AutoSize = true, Anchor = AnchorStyles.Left };
            this.LabelAlternative1 = new Label { Text = "Alternative", AutoSize = true, Anchor = AnchorStyles.Left };
            this.radDropDownButton1 = new Telerik.WinControls.UI.RadDropDownButton { Width = 220 };
            this.radDropDownButton2 = new Telerik.WinControls.UI.RadDropDownButton { Width = 220 };
            this.boxJahr1 = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 100 };
            this.boxJahr2 = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 100 };
            this.BoxAlternative1 = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 140 };
            this.BoxAlternative2 = new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList, Width = 140 };
            this.trackRotation = new TrackBar { Width = 120, TickStyle = TickStyle.None };
            this.trackElevation = new TrackBar { Width = 120, TickStyle = TickStyle.None };
            this.trackInclination = new TrackBar { Width = 120, TickStyle = TickStyle.None };
            this.rangeInclination = new Telerik.WinControls.UI.RadTrackBar { Width = 160 };
            this.rangeElevation = new Telerik.WinControls.UI.RadTrackBar { Width = 160 };
            this.rangeRotation = new Telerik.WinControls.UI.RadTrackBar { Width = 160 };
            this.radLabel1 = new Telerik.WinControls.UI.RadLabel { Text = "Bereich X", AutoSize = true };
            this.radLabel2 = new Telerik.WinControls.UI.RadLabel { Text = "Bereich Y", AutoSize = true };
            this.radLabel3 = new Telerik.WinControls.UI.RadLabel { Text = "Bereich Häufigkeit", AutoSize = true };
            this.radLabel4 = new Telerik.WinControls.UI.RadLabel { Text = "Ansicht (Abstand, Höhe, Drehung)", AutoSize = true };
            this.lblMessage = new Label { Dock = DockStyle.Bottom, Height = 20, ForeColor = Color.DarkRed };
            this.graph3D1 = new Plot3D.Graph3D { Dock = DockStyle.Fill };
            this.SuspendLayout();
            var t = this.TableLayoutPanel1;
            t.Controls.AddRange(new Control[] { Label1, radDropDownButton1, LabelJahr1, boxJahr1, LabelAlternative1, BoxAlternative1 });
            t.Controls.Add(label2, 0, 1); t.Controls.Add(radDropDownButton2, 1, 1); t.Controls.Add(label3, 2, 1); t.Controls.Add(boxJahr2, 3, 1); t.Controls.Add(BoxAlternative2, 5, 1);
            t.Controls.Add(radLabel1, 0, 2); t.Controls.Add(rangeInclination, 1, 2); t.Controls.Add(radLabel2, 2, 2); t.Controls.Add(rangeElevation, 3, 2); t.Controls.Add(radLabel3, 4, 2); t.Controls.Add(rangeRotation, 5, 2);
            t.Controls.Add(radLabel4, 0, 3); t.Controls.Add(trackInclination, 1, 3); t.Controls.Add(trackElevation, 3, 3); t.Controls.Add(trackRotation, 5, 3);
            this.BoxAlternative1.SelectedIndexChanged += this.BoxAlternative1_SelectedIndexChanged;
            this.BoxAlternative2.SelectedIndexChanged += this.BoxAlternative2_SelectedIndexChanged;
            this.boxJahr1.SelectedIndexChanged += this.boxJahr1_SelectedIndexChanged;
            this.boxJahr2.SelectedIndexChanged += this.boxJahr2_SelectedIndexChanged;
            this.trackElevation.ValueChanged += this.trackElevation_ValueChanged;
            this.trackInclination.ValueChanged += this.trackInclination_ValueChanged;
            this.trackRotation.Validated += this.trackRotation_Validated;
            this.rangeElevation.RangeValueChanged += this.rangeElevation_RangeValueChanged;
            this.rangeInclination.RangeValueChanged += this.rangeInclination_RangeValueChanged;
            this.rangeRotation.RangeValueChanged += this.rangeRotation_RangeValueChanged;
            this.Controls.Add(this.graph3D1);
            this.Controls.Add(this.lblMessage);
            this.Controls.Add(this.TableLayoutPanel1);
            this.Name = "Correlation3DControl";
            this.Size = new Size(900, 640);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
    }
}
