/*
 * A WinForms user control that lets the user pick one of five risk relevance levels with radio
 * buttons and shows, for each level, the value bound of that level formatted by a currency
 * formatter. Assigning RelevanzSkala fills the radio texts from the scale, writes a status line
 * about the base value and fills the limit labels. Currency should be set before RelevanzSkala,
 * because the limits are formatted only inside that setter. A click on any radio raises
 * ValueChanged, and RRelevanz reads or sets the checked level through the radio collection.
 */
using System;
using System.Windows.Forms;

using Evdavik;
using Evdavik.Basics;
using Evdavik.Services;
using teldarel;
using teldarel.data;

namespace norlebex.Risiken.Forms
{
    public class RisikoRelevanz : UserControl, ICultureChanged
    {
        #region variables
        /// <summary>
        /// Pairs each radio button with a relevanz value. Relevanz0 holds level 1, so a button's
        /// suffix is always its level minus one.
        /// </summary>
        protected Evdavik.BaseCtrl.RadioCollection<relevanz> m_radio;

        /// <summary>
        /// Stays null until RelevanzSkala is assigned. FormatLimit reads it, but it is reached only
        /// after the setter's null check.
        /// </summary>
        private IRisikoRelevanz m_relevanz;
        private Evdavik.Formatting.INumberConvertible<double> m_currency;

        private System.ComponentModel.IContainer components;
        internal System.Windows.Forms.GroupBox LRelevanz;
        internal System.Windows.Forms.Label Limit45a;
        internal System.Windows.Forms.Label Basisgroesse;
        internal System.Windows.Forms.Label Limit45;
        internal System.Windows.Forms.Label Limit34;
        internal System.Windows.Forms.Label Limit23;
        internal System.Windows.Forms.Label Limit12;
        internal System.Windows.Forms.Label Label5;
        internal System.Windows.Forms.Label Label4;
        internal System.Windows.Forms.Label Label3;
        internal System.Windows.Forms.Label Label2;
        internal System.Windows.Forms.Label Label1;
        internal System.Windows.Forms.RadioButton Relevanz0;
        internal System.Windows.Forms.RadioButton Relevanz1;
        internal System.Windows.Forms.RadioButton Relevanz2;
        internal System.Windows.Forms.RadioButton Relevanz3;
        internal System.Windows.Forms.RadioButton Relevanz4;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        #endregion

        #region events
        public event EventHandler ValueChanged;
        #endregion

        public RisikoRelevanz()
        {
            InitializeComponent();


            // The registration order pairs Relevanz0..Relevanz4 with levels 1..5, the same
            // numbering used by the RelevanzSkala setter and the row labels "1" to "5".
            m_radio = new Evdavik.BaseCtrl.RadioCollection<relevanz>();
            m_radio.add(Relevanz0, new relevanz(1));
            m_radio.add(Relevanz1, new relevanz(2));
            m_radio.add(Relevanz2, new relevanz(3));
            m_radio.add(Relevanz3, new relevanz(4));
            m_radio.add(Relevanz4, new relevanz(5));

            m_radio.clicked += new Evdavik.BaseCtrl.RadioCollection<relevanz>.clickedEventHandler(m_radio_clicked);

            ResourceCulture.Handle(this);
        }

        private void m_radio_clicked()
        {
            // Skipped when nobody has subscribed. The collection's clicked event has no arguments,
            // so only the sender is passed on.
            if (ValueChanged != null)
                ValueChanged(this, EventArgs.Empty);
        }

        #region ICultureChanged
        public void OnCultureChanged()
        {
            LRelevanz.Text = Evdavik.Central.Instance.Translator()["Relevanz.Relevanz"];
        }


        #endregion

        public IRisikoRelevanz RelevanzSkala
        {
            get
            {
                return m_relevanz;
            }

            set
            {
                m_relevanz = value;

                // Assigning null stores null but leaves the texts from the previous scale on
                // screen.
                if (value != null)
                {
                    Relevanz0.Text = m_relevanz.Skala.RelevanzText(new relevanz(1));
                    Relevanz1.Text = m_relevanz.Skala.RelevanzText(new relevanz(2));
                    Relevanz2.Text = m_relevanz.Skala.RelevanzText(new relevanz(3));
                    Relevanz3.Text = m_relevanz.Skala.RelevanzText(new relevanz(4));
                    Relevanz4.Text = m_relevanz.Skala.RelevanzText(new relevanz(5));

                    Evdavik.ILocalizeString L = Evdavik.Central.Instance.Translator();
                    // Starting with "{0}" means an error code the switch does not match shows only
                    // the bare base value. Each translated text receives BasisGroesse at its {0}
                    // placeholder.
                    string sTxt = "{0}";
                    switch (value.Error)
                    {
                        case IRisikoRelevanz.ErrorCode.OKManual: sTxt = L["Relevanz.Risikobewertung.ManuellBasis"]; break;
                        case IRisikoRelevanz.ErrorCode.OKDefault: sTxt = L["Relevanz.Risikobewertung.DefaultBasis"]; break;
                        case IRisikoRelevanz.ErrorCode.KeineEBITMarge: sTxt = L["Relevanz.FehlendeBenchmarkEBITMarge"]; break;
                        case IRisikoRelevanz.ErrorCode.KeineBranche: sTxt = L["Relevanz.MeldungKeineBranche"]; break;
                        case IRisikoRelevanz.ErrorCode.KeinUmsatz: sTxt = L["Relevanz.MeldungKeinUmsatz"]; break;
                    }

                    Basisgroesse.Text = string.Format(sTxt, m_relevanz.BasisGroesse);

                    // This is the only call that refreshes the limit labels, so a later change to
                    // Currency shows only after RelevanzSkala is assigned again.
                    SetContent();
                }

            }
        }

        public Evdavik.Formatting.INumberConvertible<double> Currency
        {
            get
            {
                return m_currency;
            }

            set
            {
                m_currency = value;
            }
        }

        private void SetContent()
        {
            // Rows 1 to 4 show "< " plus their own level's upper bound. Row 5 shows "> " plus
            // level 4's upper bound.
            Limit12.Text = "< " + FormatLimit(1);
            Limit23.Text = "< " + FormatLimit(2);
            Limit34.Text = "< " + FormatLimit(3);
            Limit45.Text = "< " + FormatLimit(4);
            // Level 5 has no bound of its own, so it reuses level 4's bound. If that bound formats
            // as "500", row 4 reads "< 500" and row 5 reads "> 500".
            Limit45a.Text = "> " + FormatLimit(4);
        }

        private string FormatLimit(int index)
        {
            // Indices 1 to 4 are wrapped as relevanz levels and converted to a value by the scale.
            // Level 5's bound is never requested.
            double wert = m_relevanz.RelevanzObergrenzeToWert(new relevanz(index));

            // Without a formatter the result is empty, so the label shows only its comparison
            // sign.
            if (m_currency != null)
                return m_currency.Format(wert, false);
            else return string.Empty;
        }

        public relevanz RRelevanz
        {
            get
            {
                return m_radio.check;
            }

            set
            {
                m_radio.check = value;
            }
        }


        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }


        #region Designer Code
        /// <summary>
        /// Builds a three-column table: row numbers, limit labels, then radios. Rows 0 to 4 hold
        /// levels 1 to 5. The radio texts set here are replaced once RelevanzSkala is assigned.
        /// </summary>
        private void InitializeComponent()
        {
            LRelevanz = new System.Windows.Forms.GroupBox();
            tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            Label1 = new System.Windows.Forms.Label();
            Limit45a = new System.Windows.Forms.Label();
            Relevanz4 = new System.Windows.Forms.RadioButton();
            Relevanz3 = new System.Windows.Forms.RadioButton();
            Relevanz2 = new System.Windows.Forms.RadioButton();
            Relevanz1 = new System.Windows.Forms.RadioButton();
            Relevanz0 = new System.Windows.Forms.RadioButton();
            Label5 = new System.Windows.Forms.Label();
            Label2 = new System.Windows.Forms.Label();
            Label3 = new System.Windows.Forms.Label();
            Limit45 = new System.Windows.Forms.Label();
            Label4 = new System.Windows.Forms.Label();
            Limit12 = new System.Windows.Forms.Label();
            Limit23 = new System.Windows.Forms.Label();
            Limit34 = new System.Windows.Forms.Label();
            Basisgroesse = new System.Windows.Forms.Label();
            LRelevanz.SuspendLayout();
            tableLayoutPanel1.SuspendLayout();
            SuspendLayout();
            // 
            // LRelevanz
            // 
            LRelevanz.AutoSize = true;
            LRelevanz.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            LRelevanz.BackColor = System.Drawing.Color.Transparent;
            LRelevanz.Controls.Add(tableLayoutPanel1);
            LRelevanz.Controls.Add(Basisgroesse);
            LRelevanz.Location = new System.Drawing.Point(3, 3);
            LRelevanz.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            LRelevanz.Name = "LRelevanz";
            LRelevanz.Padding = new System.Windows.Forms.Padding(3, 3, 3, 0);
            LRelevanz.Size = new System.Drawing.Size(761, 163);
            LRelevanz.TabIndex = 4;
            LRelevanz.TabStop = false;
            LRelevanz.Text = "Relevanz";
            // 
            // tableLayoutPanel1
            // 
            tableLayoutPanel1.AutoSize = true;
            tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            tableLayoutPanel1.ColumnCount = 3;
            tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100F));
            tableLayoutPanel1.Controls.Add(Label1, 0, 0);
            tableLayoutPanel1.Controls.Add(Limit45a, 1, 4);
            tableLayoutPanel1.Controls.Add(Relevanz4, 2, 4);
            tableLayoutPanel1.Controls.Add(Relevanz3, 2, 3);
            tableLayoutPanel1.Controls.Add(Relevanz2, 2, 2);
            tableLayoutPanel1.Controls.Add(Relevanz1, 2, 1);
            tableLayoutPanel1.Controls.Add(Relevanz0, 2, 0);
            tableLayoutPanel1.Controls.Add(Label5, 0, 4);
            tableLayoutPanel1.Controls.Add(Label2, 0, 1);
            tableLayoutPanel1.Controls.Add(Label3, 0, 2);
            tableLayoutPanel1.Controls.Add(Limit45, 1, 3);
            tableLayoutPanel1.Controls.Add(Label4, 0, 3);
            tableLayoutPanel1.Controls.Add(Limit12, 1, 0);
            tableLayoutPanel1.Controls.Add(Limit23, 1, 1);
            tableLayoutPanel1.Controls.Add(Limit34, 1, 2);
            tableLayoutPanel1.Location = new System.Drawing.Point(6, 35);
            tableLayoutPanel1.Margin = new System.Windows.Forms.Padding(3, 0, 3, 0);
            tableLayoutPanel1.Name = "tableLayoutPanel1";
            tableLayoutPanel1.RowCount = 5;
            tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            tableLayoutPanel1.Size = new System.Drawing.Size(749, 115);
            tableLayoutPanel1.TabIndex = 16;
            // 
            // Label1
            // 
            Label1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            Label1.AutoSize = true;
            Label1.Location = new System.Drawing.Point(3, 3);
            Label1.Margin = new System.Windows.Forms.Padding(3);
            Label1.Name = "Label1";
            Label1.Size = new System.Drawing.Size(13, 17);
            Label1.TabIndex = 5;
            Label1.Text = "1";
            Label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // Limit45a
            // 
            Limit45a.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            Limit45a.AutoSize = true;
            Limit45a.Location = new System.Drawing.Point(22, 95);
            Limit45a.Margin = new System.Windows.Forms.Padding(3);
            Limit45a.Name = "Limit45a";
            Limit45a.Size = new System.Drawing.Size(51, 17);
            Limit45a.TabIndex = 15;
            Limit45a.Text = "Label45a";
            Limit45a.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // Relevanz4
            // 
            Relevanz4.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            Relevanz4.AutoSize = true;
            Relevanz4.Location = new System.Drawing.Point(79, 95);
            Relevanz4.Name = "Relevanz4";
            Relevanz4.Size = new System.Drawing.Size(559, 17);
            Relevanz4.TabIndex = 4;
            Relevanz4.Text = "Schwerwiegende Risiken, die zu einem Jahresfehlbetrag führen und den Unternehmenswert erheblich reduzieren.";
            // 
            // Relevanz3
            // 
            Relevanz3.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            Relevanz3.AutoSize = true;
            Relevanz3.Location = new System.Drawing.Point(79, 72);
            Relevanz3.Name = "Relevanz3";
            Relevanz3.Size = new System.Drawing.Size(559, 17);
            Relevanz3.TabIndex = 3;
            Relevanz3.Text = "Schwerwiegende Risiken, die zu einem Jahresfehlbetrag führen und den Unternehmenswert erheblich reduzieren.";
            // 
            // Relevanz2
            // 
            Relevanz2.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            Relevanz2.AutoSize = true;
            Relevanz2.Location = new System.Drawing.Point(79, 49);
            Relevanz2.Name = "Relevanz2";
            Relevanz2.Size = new System.Drawing.Size(667, 17);
            Relevanz2.TabIndex = 2;
            Relevanz2.Text = "Bedeutende Risiken, die den Jahresabschluss stark beeinflussen oder zu einer spürbaren Reduzierung des Unternehmenswertes führen.";
            // 
            // Relevanz1
            // 
            Relevanz1.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            Relevanz1.AutoSize = true;
            Relevanz1.Location = new System.Drawing.Point(79, 26);
            Relevanz1.Name = "Relevanz1";
            Relevanz1.Size = new System.Drawing.Size(428, 17);
            Relevanz1.TabIndex = 1;
            Relevanz1.Text = "Mittlere Risiken, die eine spürbare Beeinträchtigung des Jahresabschlusses bewirken.";
            // 
            // Relevanz0
            // 
            Relevanz0.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            Relevanz0.AutoSize = true;
            Relevanz0.Location = new System.Drawing.Point(79, 3);
            Relevanz0.Name = "Relevanz0";
            Relevanz0.Size = new System.Drawing.Size(482, 17);
            Relevanz0.TabIndex = 0;
            Relevanz0.Text = "Unbedeutendes Risiko, das weder Jahresabschluss noch Unternehmenswert spürbar beeinflusst.";
            // 
            // Label5
            // 
            Label5.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            Label5.AutoSize = true;
            Label5.Location = new System.Drawing.Point(3, 95);
            Label5.Margin = new System.Windows.Forms.Padding(3);
            Label5.Name = "Label5";
            Label5.Size = new System.Drawing.Size(13, 17);
            Label5.TabIndex = 9;
            Label5.Text = "5";
            Label5.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // Label2
            // 
            Label2.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            Label2.AutoSize = true;
            Label2.Location = new System.Drawing.Point(3, 26);
            Label2.Margin = new System.Windows.Forms.Padding(3);
            Label2.Name = "Label2";
            Label2.Size = new System.Drawing.Size(13, 17);
            Label2.TabIndex = 6;
            Label2.Text = "2";
            Label2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // Label3
            // 
            Label3.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            Label3.AutoSize = true;
            Label3.Location = new System.Drawing.Point(3, 49);
            Label3.Margin = new System.Windows.Forms.Padding(3);
            Label3.Name = "Label3";
            Label3.Size = new System.Drawing.Size(13, 17);
            Label3.TabIndex = 7;
            Label3.Text = "3";
            Label3.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // Limit45
            // 
            Limit45.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            Limit45.AutoSize = true;
            Limit45.Location = new System.Drawing.Point(22, 72);
            Limit45.Margin = new System.Windows.Forms.Padding(3);
            Limit45.Name = "Limit45";
            Limit45.Size = new System.Drawing.Size(39, 17);
            Limit45.TabIndex = 13;
            Limit45.Text = "Label9";
            Limit45.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // Label4
            // 
            Label4.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            Label4.AutoSize = true;
            Label4.Location = new System.Drawing.Point(3, 72);
            Label4.Margin = new System.Windows.Forms.Padding(3);
            Label4.Name = "Label4";
            Label4.Size = new System.Drawing.Size(13, 17);
            Label4.TabIndex = 8;
            Label4.Text = "4";
            Label4.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // Limit12
            // 
            Limit12.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            Limit12.AutoSize = true;
            Limit12.Location = new System.Drawing.Point(22, 3);
            Limit12.Margin = new System.Windows.Forms.Padding(3);
            Limit12.Name = "Limit12";
            Limit12.Size = new System.Drawing.Size(39, 17);
            Limit12.TabIndex = 10;
            Limit12.Text = "Label6";
            Limit12.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // Limit23
            // 
            Limit23.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            Limit23.AutoSize = true;
            Limit23.Location = new System.Drawing.Point(22, 26);
            Limit23.Margin = new System.Windows.Forms.Padding(3);
            Limit23.Name = "Limit23";
            Limit23.Size = new System.Drawing.Size(39, 17);
            Limit23.TabIndex = 11;
            Limit23.Text = "Label7";
            Limit23.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // Limit34
            // 
            Limit34.Anchor = System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            Limit34.AutoSize = true;
            Limit34.Location = new System.Drawing.Point(22, 49);
            Limit34.Margin = new System.Windows.Forms.Padding(3);
            Limit34.Name = "Limit34";
            Limit34.Size = new System.Drawing.Size(39, 17);
            Limit34.TabIndex = 12;
            Limit34.Text = "Label8";
            Limit34.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            // 
            // Basisgroesse
            // 
            Basisgroesse.AutoSize = true;
            Basisgroesse.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, 0);
            Basisgroesse.ForeColor = System.Drawing.Color.Blue;
            Basisgroesse.Location = new System.Drawing.Point(38, 16);
            Basisgroesse.Name = "Basisgroesse";
            Basisgroesse.Size = new System.Drawing.Size(81, 13);
            Basisgroesse.TabIndex = 14;
            Basisgroesse.Text = "Basisgroesse";
            // 
            // RisikoRelevanz
            // 
            AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            AutoSize = true;
            AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            BackColor = System.Drawing.Color.Transparent;
            Controls.Add(LRelevanz);
            Name = "RisikoRelevanz";
            Size = new System.Drawing.Size(767, 167);
            LRelevanz.ResumeLayout(false);
            LRelevanz.PerformLayout();
            tableLayoutPanel1.ResumeLayout(false);
            tableLayoutPanel1.PerformLayout();
            ResumeLayout(false);
            PerformLayout();

        }
        #endregion
    }
}
