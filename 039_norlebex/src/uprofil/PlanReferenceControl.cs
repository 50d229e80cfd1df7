/*
 * A WinForms control for choosing a base annual statement (Jahresabschluss) and starting planning
 * commands from it. The host calls SetReference to fill the combo box and can call SetFormAlign to
 * line up the header labels with its own columns. The control computes no planning values itself.
 * It turns selection changes and button clicks into the events Uebernehmen, ProzenteAendern,
 * UmsatzAendern and UmsatzFestlegen, each carrying the selected statement, an entered number or
 * the raw percent text. The static QuotePanelDisabled is read only in the constructor, so it must
 * be set before an instance is created.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using teldarel.data;
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Services;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.uprofil
{
    public class PlanReferenceControl : UserControl
    {
        /// <summary>
        /// Only the constructor reads this switch, so changing it later affects only controls
        /// created afterwards.
        /// </summary>
        [ExternalSwitch("Panel für Quoten deaktivieren", ExplicitFullName = "teldarel.uprofil.PlanReferenceControl.QuotePanelDisabled")]
        public static bool QuotePanelDisabled { get; set; } = false;

        public PlanReferenceControl()
        {
            // This must run first, because every child control used below is created here.
            this.InitializeComponent();

            // Make this control transparent as much as possible
            this.SetStyle(ControlStyles.SupportsTransparentBackColor, true);
            this.BackColor = Color.Transparent;

            // The localized texts replace the German defaults set in InitializeComponent. Both
            // revenue apply buttons use the same key.
            ILocalizeString Loc = _CentralServices.Translator(Central.Instance);
            this.Basis.Text = Loc["JA.Plan.Basiswert"];
            this.Zuwachs.Text = Loc["JA.Plan.Zuwachs"];
            this.Plan.Text = Loc["JA.Plan.Planwerte"];
            this.Quote.Text = Loc["JA.Plan.Umsatzanteil"];
            this.GroupBox6.Text = Loc["JA.Plan.Reference"];
            this.Text1.Text = Loc["JA.Plan.Text"];
            this.Text2.Text = Loc["JA.Plan.Basis"];
            this.ApplyProzenteAendern.Text = Loc["JA.Plan.change"];
            this.LUmsatzQuote.Text = Loc["JA.Plan.Umsatzquote"];
            this.ApplyUmsatzFestlegen.Text = Loc["JA.Plan.apply"];
            this.ApplyUmsatzErhoehung.Text = Loc["JA.Plan.apply"];

            this.Plan.BackColor = BaseColors.ContrastBackground;
            this.Basis.BackColor = BaseColors.ContrastBackground;
            this.Zuwachs.BackColor = BaseColors.ContrastBackground;
            this.Quote.BackColor = BaseColors.ContrastBackground;

            this.ApplyProzenteAendern.BackColor = BaseColors.ButtonBackgroundColor;
            this.ApplyProzenteAendern.ForeColor = BaseColors.ButtonForegroundColor;
            this.ApplyUmsatzFestlegen.BackColor = BaseColors.ButtonBackgroundColor;
            this.ApplyUmsatzFestlegen.ForeColor = BaseColors.ButtonForegroundColor;
            this.ApplyUmsatzErhoehung.BackColor = BaseColors.ButtonBackgroundColor;
            this.ApplyUmsatzErhoehung.ForeColor = BaseColors.ButtonForegroundColor;

            // Hiding the panel also shrinks the control by the panel's height. With the designer
            // sizes that is 130 - 48 = 82 pixels.
            if (QuotePanelDisabled)
            {
                this.QuotePanel.Visible = false;
                this.QuotePanel.Enabled = false;
                this.Height -= QuotePanel.Height;
            }

            // Handlers are attached only after construction has set texts and colours.
            this.ListeJahresabschluesse.SelectedIndexChanged += new EventHandler(this.ListeJahresabschluesse_SelectedIndexChanged);
            this.ApplyUmsatzFestlegen.Click += new EventHandler(this.ApplyUmsatzFestlegen_Click);
            this.ApplyUmsatzErhoehung.Click += new EventHandler(this.ApplyUmsatzErhoehung_Click);
            this.ApplyProzenteAendern.Click += new EventHandler(this.ApplyProzenteAendern_Click);

            // Only Umsatzerhoehung gets the one-digit percent format. VorgabeProzente keeps its
            // default format.
            this.Umsatzerhoehung.NumberFormat = teldarel.common.currency.percentonedigit;
        }

        public event PlanReferenceControl.UebernehmenEventHandler Uebernehmen;

        public event PlanReferenceControl.ProzenteAendernEventHandler ProzenteAendern;

        public event PlanReferenceControl.UmsatzAendernEventHandler UmsatzAendern;

        public event PlanReferenceControl.UmsatzFestlegenEventHandler UmsatzFestlegen;

        private void ApplyProzenteAendern_Click(object sender, EventArgs e)
        {
            // With no base year selected, the click is silently ignored, unlike the two revenue
            // buttons. The unparsed text is passed on, so subscribers must parse it themselves.
            if (this.ListeJahresabschluesse.SelectedItem != null)
                this.ProzenteAendern?.Invoke(this.VorgabeProzente.Text);
        }

        private void ApplyUmsatzErhoehung_Click(object sender, EventArgs e)
        {
            // Without a selected base year, an error prompt is shown and no event is raised.
            if (this.ListeJahresabschluesse.SelectedItem == null)
            {
                _CentralServices.LocaleConsole(Central.Instance).Prompt("MsgBox.NoBaseYear", ConsoleCategory.Error);
                return;
            }
            double p;
            // The event fires only if GetDoubleValue reports a usable value. The value is the
            // percent change for the selected statement.
            if (this.Umsatzerhoehung.GetDoubleValue(out p))
                this.UmsatzAendern?.Invoke(((PlanReferenceControl.ComboBoxItem)this.ListeJahresabschluesse.SelectedItem).j, p);
        }

        private void ApplyUmsatzFestlegen_Click(object sender, EventArgs e)
        {
            if (this.ListeJahresabschluesse.SelectedItem == null)
            {
                _CentralServices.LocaleConsole(Central.Instance).Prompt("MsgBox.NoBaseYear", ConsoleCategory.Error);
                return;
            }
            double p;
            // The value here is an absolute revenue amount from NeuerUmsatz, whose designer
            // minimum is 0.
            if (this.NeuerUmsatz.GetDoubleValue(out p))
                this.UmsatzFestlegen?.Invoke(((PlanReferenceControl.ComboBoxItem)this.ListeJahresabschluesse.SelectedItem).j, p);
        }

        private void ListeJahresabschluesse_SelectedIndexChanged(object sender, EventArgs e)
        {
            // A negative index means nothing is selected. The user then gets an error prompt
            // instead of an Uebernehmen event.
            if (this.ListeJahresabschluesse.SelectedIndex >= 0)
            {
                this.Uebernehmen?.Invoke(((PlanReferenceControl.ComboBoxItem)this.ListeJahresabschluesse.SelectedItem).j);
            }
            else
            {
                _CentralServices.LocaleConsole(Central.Instance).Prompt("JA.Plan.Error", ConsoleCategory.Error);
            }
        }

        public void SetFormAlign(FormAlignLayout pfl)
        {
            // Columns 1 to 3 of pfl are shifted by the group box's left edge plus 4. For example,
            // InnerLeft 280 with GroupBox6.Left 6 gives 290. Plan keeps its designer width.
            this.Basis.Left = pfl[1].InnerLeft + this.GroupBox6.Left + 4;
            this.Basis.Width = pfl[1].InnerWidth;
            this.Zuwachs.Left = pfl[2].InnerLeft + this.GroupBox6.Left + 4;
            this.Zuwachs.Width = pfl[2].InnerWidth;
            this.Plan.Left = pfl[3].InnerLeft + this.GroupBox6.Left + 4;
            // A zero-width column 4 hides the Quote label. Either way, the group box ends 8 pixels
            // past the last column's absolute right.
            if (pfl[4].InnerWidth != 0)
            {
                this.Quote.Visible = true;
                this.Quote.Left = pfl[4].InnerLeft;
                this.GroupBox6.Width = pfl.LastColumn.AbsoluteRight + 8;
                // Quote stretches from its left edge to the group box's right edge. Unlike the
                // other labels, its left is not offset by the group box.
                this.Quote.Width = this.GroupBox6.Width - this.Quote.Left;
            }
            else
            {
                this.Quote.Visible = false;
                this.GroupBox6.Width = pfl.LastColumn.AbsoluteRight + 8;
            }
            // The whole control is made 4 pixels wider than the group box's right edge.
            this.Width = this.GroupBox6.Right + 4;
        }

        /// <summary>
        /// Fills the list with every statement except the one being planned (compared by reference)
        /// and returns the base year. If refjahr matches no listed jahrgang and source is not
        /// empty, it falls back to destination.Vorjahr and writes that year's jahrgang back into
        /// refjahr. With an empty source it returns null and leaves refjahr unchanged.
        /// </summary>
        public teldarel.data.Jahresabschluss SetReference(teldarel.data.Jahresabschluss[] source, ref string refjahr, teldarel.data.Jahresabschluss destination)
        {
            this.ListeJahresabschluesse.Items.Clear();
            teldarel.data.Jahresabschluss result = null;
            foreach (teldarel.data.Jahresabschluss ja in source)
            {
                // Reference comparison drops only the very object being planned. A different
                // object with the same jahrgang is still listed.
                if (!object.ReferenceEquals(ja, destination))
                {
                    this.ListeJahresabschluesse.Items.Add(new PlanReferenceControl.ComboBoxItem(ja));
                    if (!string.IsNullOrEmpty(refjahr) && ja.jahrgang == refjahr)
                    {
                        result = ja;
                    }
                }
            }
            // The fallback also applies when every entry was the destination and the list is
            // therefore empty. For example, refjahr "2019" with no listed 2019 yields
            // destination.Vorjahr, and refjahr becomes its jahrgang.
            if (result == null && source.Length != 0)
            {
                result = destination.Vorjahr;
                refjahr = result.jahrgang;
            }
            // In DropDownList style, setting Text selects the item whose displayed text matches.
            // That text comes from ComboBoxItem.ToString.
            this.ListeJahresabschluesse.Text = refjahr;
            return result;
        }

        protected override void Dispose(bool disposing)
        {
            // components owns ErrorProvider1, so disposing it releases the provider as well.
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// In this layout, empty input in the number boxes maps to NaN. Umsatzerhoehung accepts
        /// values down to -100, and NeuerUmsatz values down to 0.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.Zuwachs = new System.Windows.Forms.Label();
            this.Plan = new System.Windows.Forms.Label();
            this.Basis = new System.Windows.Forms.Label();
            this.GroupBox6 = new System.Windows.Forms.GroupBox();
            this.QuotePanel = new System.Windows.Forms.Panel();
            this.LUmsatzQuote = new System.Windows.Forms.Label();
            this.ApplyUmsatzFestlegen = new System.Windows.Forms.Button();
            this.ApplyUmsatzErhoehung = new System.Windows.Forms.Button();
            this.Umsatzerhoehung = new Evdavik.BaseCtrl.PercentBox();
            this.ErrorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            this.NeuerUmsatz = new Evdavik.BaseCtrl.DoubleBox();
            this.Label3 = new System.Windows.Forms.Label();
            this.cur1 = new System.Windows.Forms.Label();
            this.ApplyProzenteAendern = new System.Windows.Forms.Button();
            this.Label42 = new System.Windows.Forms.Label();
            this.VorgabeProzente = new Evdavik.BaseCtrl.PercentBox();
            this.Text1 = new System.Windows.Forms.Label();
            this.ListeJahresabschluesse = new System.Windows.Forms.ComboBox();
            this.Text2 = new System.Windows.Forms.Label();
            this.Quote = new System.Windows.Forms.Label();
            this.GroupBox6.SuspendLayout();
            this.QuotePanel.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).BeginInit();
            this.SuspendLayout();
            // 
            // Zuwachs
            // 
            this.Zuwachs.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.Zuwachs.BackColor = System.Drawing.Color.SteelBlue;
            this.Zuwachs.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Zuwachs.ForeColor = System.Drawing.Color.White;
            this.Zuwachs.Location = new System.Drawing.Point(394, 106);
            this.Zuwachs.Name = "Zuwachs";
            this.Zuwachs.Size = new System.Drawing.Size(80, 23);
            this.Zuwachs.TabIndex = 49;
            this.Zuwachs.Text = "Zuwachs";
            this.Zuwachs.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // Plan
            // 
            this.Plan.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.Plan.BackColor = System.Drawing.Color.SteelBlue;
            this.Plan.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Plan.ForeColor = System.Drawing.Color.White;
            this.Plan.Location = new System.Drawing.Point(482, 106);
            this.Plan.Name = "Plan";
            this.Plan.Size = new System.Drawing.Size(100, 23);
            this.Plan.TabIndex = 48;
            this.Plan.Text = "Plan-Werte";
            this.Plan.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // Basis
            // 
            this.Basis.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.Basis.BackColor = System.Drawing.Color.SteelBlue;
            this.Basis.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Basis.ForeColor = System.Drawing.Color.White;
            this.Basis.Location = new System.Drawing.Point(286, 106);
            this.Basis.Name = "Basis";
            this.Basis.Size = new System.Drawing.Size(100, 23);
            this.Basis.TabIndex = 47;
            this.Basis.Text = "Basis-Werte";
            this.Basis.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // GroupBox6
            // 
            this.GroupBox6.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)));
            this.GroupBox6.BackColor = System.Drawing.Color.Transparent;
            this.GroupBox6.Controls.Add(this.QuotePanel);
            this.GroupBox6.Controls.Add(this.ApplyProzenteAendern);
            this.GroupBox6.Controls.Add(this.Label42);
            this.GroupBox6.Controls.Add(this.VorgabeProzente);
            this.GroupBox6.Controls.Add(this.Text1);
            this.GroupBox6.Controls.Add(this.ListeJahresabschluesse);
            this.GroupBox6.Controls.Add(this.Text2);
            this.GroupBox6.Location = new System.Drawing.Point(6, 4);
            this.GroupBox6.Name = "GroupBox6";
            this.GroupBox6.Size = new System.Drawing.Size(700, 96);
            this.GroupBox6.TabIndex = 46;
            this.GroupBox6.TabStop = false;
            this.GroupBox6.Text = "Plandaten aus Ist-Daten berechnen";
            // 
            // QuotePanel
            // 
            this.QuotePanel.Controls.Add(this.LUmsatzQuote);
            this.QuotePanel.Controls.Add(this.ApplyUmsatzFestlegen);
            this.QuotePanel.Controls.Add(this.ApplyUmsatzErhoehung);
            this.QuotePanel.Controls.Add(this.Umsatzerhoehung);
            this.QuotePanel.Controls.Add(this.NeuerUmsatz);
            this.QuotePanel.Controls.Add(this.Label3);
            this.QuotePanel.Controls.Add(this.cur1);
            this.QuotePanel.Location = new System.Drawing.Point(256, 38);
            this.QuotePanel.Name = "QuotePanel";
            this.QuotePanel.Size = new System.Drawing.Size(438, 48);
            this.QuotePanel.TabIndex = 15;
            // 
            // LUmsatzQuote
            // 
            this.LUmsatzQuote.Location = new System.Drawing.Point(0, 10);
            this.LUmsatzQuote.Name = "LUmsatzQuote";
            this.LUmsatzQuote.Size = new System.Drawing.Size(206, 26);
            this.LUmsatzQuote.TabIndex = 6;
            this.LUmsatzQuote.Text = "Umsatz anpassen, Quoten beibehalten, andere Werte unverändert übernehmen";
            this.LUmsatzQuote.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // ApplyUmsatzFestlegen
            // 
            this.ApplyUmsatzFestlegen.BackColor = System.Drawing.Color.Lavender;
            this.ApplyUmsatzFestlegen.Location = new System.Drawing.Point(324, 2);
            this.ApplyUmsatzFestlegen.Name = "ApplyUmsatzFestlegen";
            this.ApplyUmsatzFestlegen.Size = new System.Drawing.Size(68, 23);
            this.ApplyUmsatzFestlegen.TabIndex = 13;
            this.ApplyUmsatzFestlegen.Text = "anwenden";
            this.ApplyUmsatzFestlegen.UseVisualStyleBackColor = false;
            // 
            // ApplyUmsatzErhoehung
            // 
            this.ApplyUmsatzErhoehung.BackColor = System.Drawing.Color.Lavender;
            this.ApplyUmsatzErhoehung.Location = new System.Drawing.Point(324, 24);
            this.ApplyUmsatzErhoehung.Name = "ApplyUmsatzErhoehung";
            this.ApplyUmsatzErhoehung.Size = new System.Drawing.Size(68, 23);
            this.ApplyUmsatzErhoehung.TabIndex = 14;
            this.ApplyUmsatzErhoehung.Text = "anwenden";
            this.ApplyUmsatzErhoehung.UseVisualStyleBackColor = false;
            // 
            // Umsatzerhoehung
            // 
            this.Umsatzerhoehung.EmptyStringValue = double.NaN;
            this.Umsatzerhoehung.ErrorProvider = this.ErrorProvider1;
            this.Umsatzerhoehung.Location = new System.Drawing.Point(242, 26);
            this.Umsatzerhoehung.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.Umsatzerhoehung.MaxExclusive = false;
            this.Umsatzerhoehung.MinExclusive = false;
            this.Umsatzerhoehung.MinValue = -100.0;
            this.Umsatzerhoehung.Name = "Umsatzerhoehung";
            this.Umsatzerhoehung.Size = new System.Drawing.Size(44, 20);
            this.Umsatzerhoehung.TabIndex = 11;
            this.Umsatzerhoehung.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // ErrorProvider1
            // 
            this.ErrorProvider1.ContainerControl = this;
            // 
            // NeuerUmsatz
            // 
            this.NeuerUmsatz.EmptyStringValue = double.NaN;
            this.NeuerUmsatz.ErrorProvider = this.ErrorProvider1;
            this.NeuerUmsatz.Location = new System.Drawing.Point(212, 4);
            this.NeuerUmsatz.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.NeuerUmsatz.MaxExclusive = false;
            this.NeuerUmsatz.MinExclusive = false;
            this.NeuerUmsatz.MinValue = 0.0;
            this.NeuerUmsatz.Name = "NeuerUmsatz";
            this.NeuerUmsatz.Size = new System.Drawing.Size(74, 20);
            this.NeuerUmsatz.TabIndex = 7;
            this.NeuerUmsatz.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // Label3
            // 
            this.Label3.Location = new System.Drawing.Point(286, 24);
            this.Label3.Name = "Label3";
            this.Label3.Size = new System.Drawing.Size(28, 23);
            this.Label3.TabIndex = 12;
            this.Label3.Text = "%";
            this.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cur1
            // 
            this.cur1.Location = new System.Drawing.Point(286, 0);
            this.cur1.Name = "cur1";
            this.cur1.Size = new System.Drawing.Size(28, 23);
            this.cur1.TabIndex = 8;
            this.cur1.Text = "€";
            this.cur1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // ApplyProzenteAendern
            // 
            this.ApplyProzenteAendern.BackColor = System.Drawing.Color.Lavender;
            this.ApplyProzenteAendern.Location = new System.Drawing.Point(580, 16);
            this.ApplyProzenteAendern.Name = "ApplyProzenteAendern";
            this.ApplyProzenteAendern.Size = new System.Drawing.Size(68, 23);
            this.ApplyProzenteAendern.TabIndex = 4;
            this.ApplyProzenteAendern.Text = "anwenden";
            this.ApplyProzenteAendern.UseVisualStyleBackColor = false;
            // 
            // Label42
            // 
            this.Label42.Location = new System.Drawing.Point(544, 16);
            this.Label42.Name = "Label42";
            this.Label42.Size = new System.Drawing.Size(28, 23);
            this.Label42.TabIndex = 5;
            this.Label42.Text = "%";
            this.Label42.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // VorgabeProzente
            // 
            this.VorgabeProzente.EmptyStringValue = double.NaN;
            this.VorgabeProzente.ErrorProvider = this.ErrorProvider1;
            this.VorgabeProzente.Location = new System.Drawing.Point(498, 16);
            this.VorgabeProzente.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.VorgabeProzente.MaxExclusive = false;
            this.VorgabeProzente.MinExclusive = false;
            this.VorgabeProzente.Name = "VorgabeProzente";
            this.VorgabeProzente.Size = new System.Drawing.Size(44, 20);
            this.VorgabeProzente.TabIndex = 3;
            this.VorgabeProzente.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // Text1
            // 
            this.Text1.Location = new System.Drawing.Point(266, 16);
            this.Text1.Name = "Text1";
            this.Text1.Size = new System.Drawing.Size(220, 20);
            this.Text1.TabIndex = 3;
            this.Text1.Text = "Als Planung alle Werte um";
            this.Text1.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // ListeJahresabschluesse
            // 
            this.ListeJahresabschluesse.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.ListeJahresabschluesse.Location = new System.Drawing.Point(148, 16);
            this.ListeJahresabschluesse.Name = "ListeJahresabschluesse";
            this.ListeJahresabschluesse.Size = new System.Drawing.Size(100, 21);
            this.ListeJahresabschluesse.TabIndex = 1;
            // 
            // Text2
            // 
            this.Text2.Location = new System.Drawing.Point(24, 16);
            this.Text2.Name = "Text2";
            this.Text2.Size = new System.Drawing.Size(120, 20);
            this.Text2.TabIndex = 0;
            this.Text2.Text = "Basis Jahresabschluss";
            this.Text2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Quote
            // 
            this.Quote.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.Quote.BackColor = System.Drawing.Color.SteelBlue;
            this.Quote.Font = new System.Drawing.Font("Verdana", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Quote.ForeColor = System.Drawing.Color.White;
            this.Quote.Location = new System.Drawing.Point(610, 106);
            this.Quote.Name = "Quote";
            this.Quote.Size = new System.Drawing.Size(94, 23);
            this.Quote.TabIndex = 50;
            this.Quote.Text = "Umsatzanteil";
            this.Quote.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // PlanReferenceControl
            // 
            this.Controls.Add(this.Quote);
            this.Controls.Add(this.Zuwachs);
            this.Controls.Add(this.Plan);
            this.Controls.Add(this.GroupBox6);
            this.Controls.Add(this.Basis);
            this.Name = "PlanReferenceControl";
            this.Size = new System.Drawing.Size(710, 130);
            this.GroupBox6.ResumeLayout(false);
            this.GroupBox6.PerformLayout();
            this.QuotePanel.ResumeLayout(false);
            this.QuotePanel.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.ErrorProvider1)).EndInit();
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Wraps a statement for the combo box. ToString supplies the jahrgang that is shown and
        /// matched by SetReference.
        /// </summary>
        public class ComboBoxItem
        {
            public teldarel.data.Jahresabschluss j;

            public ComboBoxItem(teldarel.data.Jahresabschluss j)
            {
                this.j = j;
            }

            public override string ToString() => this.j.jahrgang;
        }

        private IContainer components;

        public Button ApplyProzenteAendern;

        public Button ApplyUmsatzErhoehung;

        public Button ApplyUmsatzFestlegen;

        public Label Basis;

        public Label cur1;

        /// <summary>
        /// Shared by all three number boxes to show their input errors.
        /// </summary>
        internal ErrorProvider ErrorProvider1;

        public GroupBox GroupBox6;

        public Label Label3;

        public Label Label42;

        public ComboBox ListeJahresabschluesse;

        public Label LUmsatzQuote;

        public DoubleBox NeuerUmsatz;

        public Label Plan;

        public Label Quote;

        /// <summary>
        /// Hidden and disabled together by the constructor when QuotePanelDisabled is set.
        /// </summary>
        internal Panel QuotePanel;

        public Label Text1;

        public Label Text2;

        public PercentBox Umsatzerhoehung;

        public PercentBox VorgabeProzente;

        public Label Zuwachs;

        public delegate void UebernehmenEventHandler(teldarel.data.Jahresabschluss j);

        /// <summary>
        /// Receives the VorgabeProzente text exactly as entered, not a parsed number.
        /// </summary>
        public delegate void ProzenteAendernEventHandler(string p);

        /// <summary>
        /// p is the percent change read from Umsatzerhoehung.
        /// </summary>
        public delegate void UmsatzAendernEventHandler(teldarel.data.Jahresabschluss j, double p);

        /// <summary>
        /// p is the absolute revenue read from NeuerUmsatz.
        /// </summary>
        public delegate void UmsatzFestlegenEventHandler(teldarel.data.Jahresabschluss j, double p);
    }
}
