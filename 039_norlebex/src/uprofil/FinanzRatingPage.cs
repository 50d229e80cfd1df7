/*
 * A settings page that edits five year weights (current year and four prior years) and two
 * switches on a GewichteFinanzrating object. The constructor picks the object to edit, hooks the
 * page to the host form's apply event and registers it for culture changes. OnLoad copies the
 * object's values into the text boxes and check boxes. OnApply parses them back and stores them
 * only when the first four weights parse. OnCultureChanged replaces every caption with a
 * translated string.
 */
using System;
using System.ComponentModel;
using System.Diagnostics;
using System.Drawing;
using System.Globalization;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using teldarel.data;
using Evdavik;
using Evdavik.Basics;
using Evdavik.Documents;
using Evdavik.Services;
using Evdavik.TransferItems;

namespace norlebex.uprofil;

public class FinanzRatingPage : UserControl, ICultureChanged
{
    private GewichteFinanzrating GewichteFinanzrating;

    private IContainer components;

    internal TextBox Jahr0;

    internal TextBox Jahr1;

    internal TextBox Jahr2;

    internal TextBox Jahr3;

    internal TextBox Jahr4;

    internal System.Windows.Forms.Label Label28;

    internal System.Windows.Forms.Label LJahr0;

    internal System.Windows.Forms.Label LJahr1;

    internal System.Windows.Forms.Label LJahr2;

    internal System.Windows.Forms.Label LJahr3;

    internal System.Windows.Forms.Label LJahr4;

    internal CheckBox Smooth;

    internal TableLayoutPanel TableLayoutPanel1;

    internal CheckBox WithDeltas;

    public FinanzRatingPage(IFormOptions form, GewichteFinanzrating gf = null)
    {
        InitializeComponent();
        // Falls back to the shared current instance and then to a fresh one, so the page always
        // has an object to read and write.
        GewichteFinanzrating = gf ?? GewichteFinanzrating.CurrentInstance ?? new GewichteFinanzrating();
        form.ApplyClicked += OnApply;
        ResourceCulture.Handle(this);
    }

    protected override void OnLoad(EventArgs e)
    {
        base.OnLoad(e);
        // Skipped in the designer, where the placeholder texts set in InitializeComponent stay
        // visible.
        if (!base.DesignMode)
        {
            Jahr0.Text = GewichteFinanzrating.Jahr[0].ToString();
            Jahr1.Text = GewichteFinanzrating.Jahr[1].ToString();
            Jahr2.Text = GewichteFinanzrating.Jahr[2].ToString();
            Jahr3.Text = GewichteFinanzrating.Jahr[3].ToString();
            Jahr4.Text = GewichteFinanzrating.Jahr[4].ToString();
            WithDeltas.Checked = GewichteFinanzrating.WithDelta;
            Smooth.Checked = GewichteFinanzrating.Smooth;
        }
    }

    public void OnApply(bool bOK)
    {
        // A page whose handle was never created still holds the designer placeholders such as
        // "Jahr0", so nothing is written back.
        if (!base.IsHandleCreated)
        {
            return;
        }
        double[] array = new double[5];
        // The non-short-circuit & runs every TryParse, so each slot is filled even after an
        // earlier failure. With NumberStyles.Any and a null provider the current culture is used,
        // so "1,5" under a German culture gives 1.5. If any of the first four fails, the object is
        // left unchanged.
        if (double.TryParse(Jahr0.Text, NumberStyles.Any, null, out array[0]) & double.TryParse(Jahr1.Text, NumberStyles.Any, null, out array[1]) & double.TryParse(Jahr2.Text, NumberStyles.Any, null, out array[2]) & double.TryParse(Jahr3.Text, NumberStyles.Any, null, out array[3]))
        {
            // The fifth result is discarded, so unparsable text there stores 0, the value TryParse
            // yields on failure.
            _ = double.TryParse(Jahr4.Text, NumberStyles.Any, null, out array[4]);
            // The whole array is replaced rather than the object's existing array being changed in
            // place.
            GewichteFinanzrating.Jahr = array;
            GewichteFinanzrating.WithDelta = WithDeltas.Checked;
            GewichteFinanzrating.Smooth = Smooth.Checked;
        }
    }

    void ICultureChanged.OnCultureChanged()
    {
        ILocalizeString i = _CentralServices.Translator(Central.Instance);
        Label28.Text = i["FR.Gewichte"];
        LJahr0.Text = i["FR.Jahr0"];
        LJahr1.Text = i["FR.Jahr1"];
        LJahr2.Text = i["FR.Jahr2"];
        LJahr3.Text = i["FR.Jahr3"];
        LJahr4.Text = i["FR.Jahr4"];
        WithDeltas.Text = i["FR.Delta"];
        Smooth.Text = i["FR.Smooth"];
        Text = i["FR.Caption"];
    }

    protected override void Dispose(bool disposing)
    {
        if (disposing && components != null)
        {
            components.Dispose();
        }
        base.Dispose(disposing);
    }

    [DebuggerStepThrough]
    private void InitializeComponent()
    {
        Smooth = new CheckBox();
        WithDeltas = new CheckBox();
        Jahr4 = new TextBox();
        LJahr4 = new System.Windows.Forms.Label();
        Jahr3 = new TextBox();
        LJahr3 = new System.Windows.Forms.Label();
        Jahr2 = new TextBox();
        LJahr2 = new System.Windows.Forms.Label();
        Jahr1 = new TextBox();
        LJahr1 = new System.Windows.Forms.Label();
        Jahr0 = new TextBox();
        LJahr0 = new System.Windows.Forms.Label();
        Label28 = new System.Windows.Forms.Label();
        TableLayoutPanel1 = new TableLayoutPanel();
        TableLayoutPanel1.SuspendLayout();
        SuspendLayout();

        Smooth.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
        Smooth.AutoSize = true;
        TableLayoutPanel1.SetColumnSpan(Smooth, 2);
        Smooth.Location = new Point(3, 162);
        Smooth.Name = "Smooth";
        Smooth.Size = new Size(411, 17);
        Smooth.TabIndex = 27;
        Smooth.Text = "Finanzrating glätten";

        WithDeltas.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
        WithDeltas.AutoSize = true;
        TableLayoutPanel1.SetColumnSpan(WithDeltas, 2);
        WithDeltas.Location = new Point(3, 139);
        WithDeltas.Margin = new Padding(3, 10, 3, 3);
        WithDeltas.Name = "WithDeltas";
        WithDeltas.Size = new Size(411, 17);
        WithDeltas.TabIndex = 25;
        WithDeltas.Text = "Änderungsraten von Eigenkapitalquote und Gesamtkapitalrendite berücksichtigen";

        Jahr4.Location = new Point(81, 108);
        Jahr4.Margin = new Padding(3, 1, 3, 1);
        Jahr4.Name = "Jahr4";
        Jahr4.Size = new Size(40, 20);
        Jahr4.TabIndex = 24;
        Jahr4.Text = "Jahr4";

        LJahr4.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
        LJahr4.AutoSize = true;
        LJahr4.Location = new Point(3, 107);
        LJahr4.Name = "LJahr4";
        LJahr4.Size = new Size(39, 22);
        LJahr4.TabIndex = 23;
        LJahr4.Text = "Jahr -4";
        LJahr4.TextAlign = ContentAlignment.MiddleLeft;

        Jahr3.Location = new Point(81, 86);
        Jahr3.Margin = new Padding(3, 1, 3, 1);
        Jahr3.Name = "Jahr3";
        Jahr3.Size = new Size(40, 20);
        Jahr3.TabIndex = 22;
        Jahr3.Text = "Jahr3";

        LJahr3.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
        LJahr3.AutoSize = true;
        LJahr3.Location = new Point(3, 85);
        LJahr3.Name = "LJahr3";
        LJahr3.Size = new Size(39, 22);
        LJahr3.TabIndex = 21;
        LJahr3.Text = "Jahr -3";
        LJahr3.TextAlign = ContentAlignment.MiddleLeft;

        Jahr2.Location = new Point(81, 64);
        Jahr2.Margin = new Padding(3, 1, 3, 1);
        Jahr2.Name = "Jahr2";
        Jahr2.Size = new Size(40, 20);
        Jahr2.TabIndex = 20;
        Jahr2.Text = "Jahr2";

        LJahr2.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
        LJahr2.AutoSize = true;
        LJahr2.Location = new Point(3, 63);
        LJahr2.Name = "LJahr2";
        LJahr2.Size = new Size(39, 22);
        LJahr2.TabIndex = 19;
        LJahr2.Text = "Jahr -2";
        LJahr2.TextAlign = ContentAlignment.MiddleLeft;

        Jahr1.Location = new Point(81, 42);
        Jahr1.Margin = new Padding(3, 1, 3, 1);
        Jahr1.Name = "Jahr1";
        Jahr1.Size = new Size(40, 20);
        Jahr1.TabIndex = 18;
        Jahr1.Text = "Jahr1";

        LJahr1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
        LJahr1.AutoSize = true;
        LJahr1.Location = new Point(3, 41);
        LJahr1.Name = "LJahr1";
        LJahr1.Size = new Size(39, 22);
        LJahr1.TabIndex = 17;
        LJahr1.Text = "Jahr -1";
        LJahr1.TextAlign = ContentAlignment.MiddleLeft;

        Jahr0.Location = new Point(81, 20);
        Jahr0.Margin = new Padding(3, 1, 3, 1);
        Jahr0.Name = "Jahr0";
        Jahr0.Size = new Size(40, 20);
        Jahr0.TabIndex = 16;
        Jahr0.Text = "Jahr0";

        LJahr0.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left;
        LJahr0.AutoSize = true;
        LJahr0.Location = new Point(3, 19);
        LJahr0.Name = "LJahr0";
        LJahr0.Size = new Size(72, 22);
        LJahr0.TabIndex = 15;
        LJahr0.Text = "aktuelles Jahr";
        LJahr0.TextAlign = ContentAlignment.MiddleLeft;

        Label28.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
        Label28.AutoSize = true;
        TableLayoutPanel1.SetColumnSpan(Label28, 2);
        Label28.Location = new Point(3, 3);
        Label28.Margin = new Padding(3);
        Label28.Name = "Label28";
        Label28.Size = new Size(411, 13);
        Label28.TabIndex = 14;
        Label28.Text = "Welchen Einfluss haben Vorjahre, sofern vorhanden, auf das Finanzrating";

        TableLayoutPanel1.AutoSize = true;
        TableLayoutPanel1.AutoSizeMode = AutoSizeMode.GrowAndShrink;
        TableLayoutPanel1.ColumnCount = 2;
        TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
        TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
        TableLayoutPanel1.Controls.Add(Label28, 0, 0);
        TableLayoutPanel1.Controls.Add(Smooth, 0, 8);
        TableLayoutPanel1.Controls.Add(LJahr0, 0, 1);
        TableLayoutPanel1.Controls.Add(LJahr1, 0, 2);
        TableLayoutPanel1.Controls.Add(WithDeltas, 0, 6);
        TableLayoutPanel1.Controls.Add(LJahr2, 0, 3);
        TableLayoutPanel1.Controls.Add(Jahr4, 1, 5);
        TableLayoutPanel1.Controls.Add(LJahr3, 0, 4);
        TableLayoutPanel1.Controls.Add(Jahr3, 1, 4);
        TableLayoutPanel1.Controls.Add(LJahr4, 0, 5);
        TableLayoutPanel1.Controls.Add(Jahr1, 1, 2);
        TableLayoutPanel1.Controls.Add(Jahr0, 1, 1);
        TableLayoutPanel1.Controls.Add(Jahr2, 1, 3);
        TableLayoutPanel1.Location = new Point(11, 11);
        TableLayoutPanel1.Name = "TableLayoutPanel1";
        TableLayoutPanel1.RowCount = 9;
        for (int row = 0; row < 9; row++)
        {
            TableLayoutPanel1.RowStyles.Add(new RowStyle());
        }
        TableLayoutPanel1.Size = new Size(417, 182);
        TableLayoutPanel1.TabIndex = 28;

        AutoScroll = true;
        AutoSize = true;
        AutoSizeMode = AutoSizeMode.GrowAndShrink;
        Controls.Add(TableLayoutPanel1);
        Name = "FinanzRatingPage";
        Padding = new Padding(8);
        Size = new Size(439, 204);
        TableLayoutPanel1.ResumeLayout(false);
        TableLayoutPanel1.PerformLayout();
        ResumeLayout(false);
        PerformLayout();
    }
}
