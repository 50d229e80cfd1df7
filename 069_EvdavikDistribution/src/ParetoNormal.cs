/*
 * Holds the parameters of a PERT beta distribution and of a Pareto distribution as
 * XML-serializable illustrations, and provides a WinForms editor for IllustrateNormalPareto
 * parameters. Each parameter property raises OnPropertyChanged only when the new value differs
 * from the old one, and the ShouldSerialize methods leave zero values out of the XML. The
 * illustrations compute their expected value, check their inputs and render plain-text and HTML
 * descriptions. The editor binds its input boxes to named properties through a FormattedBinder and
 * keeps the parameter's Absolute flag in step with two radio buttons.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using System.Xml.Serialization;
using teldarel.common;
using Evdavik.Basics;
using static Evdavik.Central;
using Evdavik.Destiny;
using Evdavik.Documents;
using Evdavik.Formatting;
using Evdavik.Services;

namespace Evdavik.Distribution
{
    /// <summary>
    /// Betaverteilung nach PERT
    /// </summary>
    [XmlType("PERT")]
    public class IllustratePert : Illustration
    {
        private double m_Max;

        private double m_Min;

        private double m_Mod;

        /// <summary>
        /// Weight of Mod in the mean; the constructor starts it at 4 rather than 0.
        /// </summary>
        private double m_lambda;

        public IllustratePert() => m_lambda = 4.0;

        public override string Description(INumberConvertible<double> currency)
        {
            var translator = _CentralServices.Translator(Central.Instance);

            var para1 = currency.Format(Min,false);
            var para2 = currency.Format(Mod, false);
            var para3 = currency.Format(Max, false);
            // lambda is formatted through the same currency formatter as the three points.
            var para4 = currency.Format(lambda, false);

            return $"{translator["Szenario.BetaPert"]}, {translator["Szenario.Dreieck.Min"]}={para1}, {translator["Szenario.Dreieck.Mod"]}={para2}, {translator["Szenario.Dreieck.Max"]}={para3} {translator["Szenario.BetaPert.Lambda"]}={para4}";
        }

        public override string HtmlFormula()
        {
            // The raw fields are interpolated with default double formatting, not through a
            // currency formatter.
            return $"<html><span style='font-family:symbol'>D</span>({this.m_Min},{this.m_Mod},{this.m_Max},{this.m_lambda})</html>";
        }

        public override string Validate()
        {
            // A NaN field only adds its own entry, because comparisons with NaN are false and skip
            // the ordering checks. Problems are joined with CRLF, so valid input yields no text.
            List<string> problems = new List<string>();
            if (Double.IsNaN(m_Max))
                problems.Add("Max=n.def.");
            if (Double.IsNaN(m_Mod))
                problems.Add("Plan=n.def.");
            if (Double.IsNaN(m_Min))
                problems.Add("Min=n.def.");
            if (Mod < Min)
                problems.Add("Plan < Min");
            if (Max < Mod)
                problems.Add("Max < Plan");
            if (Double.IsNaN(m_lambda))
                problems.Add("Lambda=n.def.");
            return string.Join("\r\n", problems.ToArray());
        }

        /// <summary>
        /// Mean of the three points with Mod weighted by lambda. Example: Min 10, Mod 20,
        /// Max 60 and lambda 4 give 150 / 6 = 25.
        /// </summary>
        public override double Erwartungswert() =>(Min + lambda * Mod + Max) / (lambda + 2.0);

        /// <summary>
        /// Only all three points at zero count as empty; lambda is ignored.
        /// </summary>
        public override bool IsEmpty() => (Min == 0.0) && (Max == 0.0) && (Mod == 0.0);

        public double Max
        {
            get => m_Max;
            set
            {
                // With NaN, != is always true, so assigning NaN again still raises
                // OnPropertyChanged.
                if (m_Max != value)
                {
                    m_Max = value;
                    OnPropertyChanged("Max");
                }
            }
        }

        public double Min
        {
            get => m_Min;
            set
            {
                if (m_Min != value)
                {
                    m_Min = value;
                    OnPropertyChanged("Min");
                }
            }
        }

        public double Mod
        {
            get => m_Mod;
            set
            {
                if (m_Mod != value)
                {
                    m_Mod = value;
                    OnPropertyChanged("Mod");
                }
            }
        }

        public double lambda
        {
            get => m_lambda;
            set
            {
                if (m_lambda != value)
                {
                    m_lambda = value;
                    OnPropertyChanged("lambda");
                }
            }
        }

        /// <summary>
        /// Lets XML written under the element name Plan fill Mod when read; a null value leaves Mod
        /// unchanged.
        /// </summary>
        [XmlElement("Plan")]
        public double? __Plan__
        {
            get => throw new NotSupportedException();
            set
            {
                if(value is double dvalue)
                    this.Mod = dvalue;
            }
        }

        /// <summary>
        /// Returning false keeps the serializer from writing Plan, so this element is only ever
        /// read.
        /// </summary>
        public bool ShouldSerialize__Plan__() => false;

        public bool ShouldSerializeMin() => m_Min != 0.0;

        public bool ShouldSerializeMax() => m_Max != 0.0;

        public bool ShouldSerializeMod() => m_Mod != 0.0;

        /// <summary>
        /// A lambda of 0 is not written; on reading, the constructor default of 4 stays, so 0 does
        /// not round-trip.
        /// </summary>
        public bool ShouldSerializelambda() => m_lambda != 0.0;
    }

    public class EditorParetoNormal : EditControl
    {/// <summary>  
        /// Required designer variable.  
        /// </summary>  
        private IContainer components = null;

        internal System.Windows.Forms.Label cur2;
        internal System.Windows.Forms.Label LHoehe;
        internal System.Windows.Forms.Label percent1;
        internal Evdavik.BaseCtrl.DoubleBox StdAbwAbsolute;
        internal System.Windows.Forms.Label cur1;
        internal System.Windows.Forms.Label LStreuung;
        internal Evdavik.BaseCtrl.DoubleBox hoehe;
        internal System.Windows.Forms.RadioButton RadioRelative;
        internal Evdavik.BaseCtrl.PercentBox StdAbwRelative;
        internal System.Windows.Forms.RadioButton RadioAbsolute;
        private System.Windows.Forms.TableLayoutPanel tableLayoutPanel1;
        internal System.Windows.Forms.Label LExponent;
        internal Evdavik.BaseCtrl.DoubleBox PotenzBox;
        /// <summary>
        /// Null when SetParameter received some other Illustration type; the radio handler then
        /// does nothing.
        /// </summary>
        private IllustrateNormalPareto m_param;
        internal System.Windows.Forms.Label LParetoApply;
        internal System.Windows.Forms.Label percent2;
        internal Evdavik.BaseCtrl.PercentBox QuantilBox;
        internal System.Windows.Forms.Label LParetoFrom;
        private System.Windows.Forms.FlowLayoutPanel flowLayoutPanel1;
        /// <summary>
        /// Shared by every input box so their range errors show on this control.
        /// </summary>
        internal System.Windows.Forms.ErrorProvider errorProvider1;

        public EditorParetoNormal()
        {
            InitializeComponent();
            // Each binding ties a box to a property name of IllustrateNormalPareto plus a label
            // that shows its unit.
            m_binder = new FormattedBinder(typeof(IllustrateNormalPareto));
            m_binder.AddBinding(hoehe, "EW", cur1, "currency");
            m_binder.AddBinding(StdAbwRelative, "DevRelative", percent1, "percent");
            m_binder.AddBinding(StdAbwAbsolute, "DevAbsolute", cur2, "currency");
            m_binder.AddBinding(QuantilBox, "grenze", percent2, "percent");
            m_binder.AddBinding(PotenzBox, "potenz", cur1, "currency");
            ResourceCulture.Handle(this);
        }

        public override void OnCultureChanged()
        {
            var theTranslator = _CentralServices.Translator(Central.Instance);
            LHoehe.Text = theTranslator["Szenario.Normal.EW"];
            LStreuung.Text = theTranslator["Szenario.Normal.StdAbw"];
            LParetoFrom.Text = theTranslator["Szenario.NormalPareto.Grenze"];
            LParetoApply.Text = theTranslator["Szenario.NormalPareto.Apply"];
            LExponent.Text = theTranslator["Szenario.NormalPareto.Exponent"];
        }

        public override void SetParameter(Illustration value, INumberFormatCluster nfc)
        {
            base.SetParameter(value, nfc);
            // m_param is assigned before the radios are set, so the CheckedChanged handler writes
            // back the same Absolute value instead of a stale one.
            m_param = value as IllustrateNormalPareto;
            if (m_param != null)
            {
                RadioAbsolute.Checked = m_param.Absolute;
                RadioRelative.Checked = !m_param.Absolute;
            }
        }

        /// <summary>
        /// Entering a relative deviation selects relative mode, so the last edited box decides
        /// which deviation applies.
        /// </summary>
        private void StdAbwRelative_ValueValidated(double newvalue)
            => RadioRelative.Checked = true;

        private void StdAbwAbsolute_ValueValidated(double newvalue)
            => RadioAbsolute.Checked = true;

        /// <summary>
        /// Only RadioRelative raises this event, but the two radios share a container, so checking
        /// either one toggles RadioRelative and ends up here. Absolute is read from RadioAbsolute
        /// in both cases.
        /// </summary>
        private void RadioRelative_CheckedChanged(object sender, EventArgs e)
        {
            if (m_param != null)
                m_param.Absolute = RadioAbsolute.Checked;
        }

        /// <summary>  
        /// Clean up any resources being used.  
        /// </summary>  
        protected override void Dispose(bool disposing)
        {
            // The components container owns errorProvider1.
            if (disposing && (components != null))
            {
                components.Dispose();
            }

            base.Dispose(disposing);
        }
        #region Windows Form Designer generated code

        /// <summary>  
        /// Required method for Designer support - do not modify  
        /// the contents of this method with the code editor.  
        /// </summary>  
        private void InitializeComponent()
        {
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.PotenzBox = new Evdavik.BaseCtrl.DoubleBox();
            this.flowLayoutPanel1 = new System.Windows.Forms.FlowLayoutPanel();
            this.LParetoFrom = new System.Windows.Forms.Label();
            this.QuantilBox = new Evdavik.BaseCtrl.PercentBox();
            this.percent2 = new System.Windows.Forms.Label();
            this.LParetoApply = new System.Windows.Forms.Label();
            this.LExponent = new System.Windows.Forms.Label();
            this.cur2 = new System.Windows.Forms.Label();
            this.LHoehe = new System.Windows.Forms.Label();
            this.percent1 = new System.Windows.Forms.Label();
            this.StdAbwAbsolute = new Evdavik.BaseCtrl.DoubleBox();
            this.cur1 = new System.Windows.Forms.Label();
            this.LStreuung = new System.Windows.Forms.Label();
            this.hoehe = new Evdavik.BaseCtrl.DoubleBox();
            this.RadioRelative = new System.Windows.Forms.RadioButton();
            this.StdAbwRelative = new Evdavik.BaseCtrl.PercentBox();
            this.RadioAbsolute = new System.Windows.Forms.RadioButton();
            this.tableLayoutPanel1.SuspendLayout();
            this.flowLayoutPanel1.SuspendLayout();
            this.SuspendLayout();
            this.components = new System.ComponentModel.Container();
            // 
            // errorProvider1
            // 
            this.errorProvider1 = new System.Windows.Forms.ErrorProvider(this.components);
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).BeginInit();
            this.errorProvider1.ContainerControl = this;
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.AutoSize = true;
            this.tableLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel1.ColumnCount = 4;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle());
            this.tableLayoutPanel1.Controls.Add(this.PotenzBox, 2, 4);
            this.tableLayoutPanel1.Controls.Add(this.flowLayoutPanel1, 0, 3);
            this.tableLayoutPanel1.Controls.Add(this.LExponent, 0, 4);
            this.tableLayoutPanel1.Controls.Add(this.cur2, 3, 2);
            this.tableLayoutPanel1.Controls.Add(this.LHoehe, 0, 0);
            this.tableLayoutPanel1.Controls.Add(this.percent1, 3, 1);
            this.tableLayoutPanel1.Controls.Add(this.StdAbwAbsolute, 2, 2);
            this.tableLayoutPanel1.Controls.Add(this.cur1, 3, 0);
            this.tableLayoutPanel1.Controls.Add(this.LStreuung, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.hoehe, 2, 0);
            this.tableLayoutPanel1.Controls.Add(this.RadioRelative, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.StdAbwRelative, 2, 1);
            this.tableLayoutPanel1.Controls.Add(this.RadioAbsolute, 1, 2);
            this.tableLayoutPanel1.Location = new System.Drawing.Point(3, 3);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 5;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle());
            this.tableLayoutPanel1.Size = new System.Drawing.Size(261, 110);
            this.tableLayoutPanel1.TabIndex = 1;
            // 
            // PotenzBox
            // 
            this.PotenzBox.EmptyStringValue = Double.NaN;
            this.PotenzBox.ErrorProvider = this.errorProvider1;
            this.PotenzBox.Location = new System.Drawing.Point(137, 89);
            this.PotenzBox.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.PotenzBox.MaxExclusive = false;
            this.PotenzBox.MinExclusive = true;
            this.PotenzBox.MinValue = 0D;
            this.PotenzBox.Name = "PotenzBox";
            this.PotenzBox.Size = new System.Drawing.Size(62, 20);
            this.PotenzBox.TabIndex = 49;
            this.PotenzBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // flowLayoutPanel1
            // 
            this.flowLayoutPanel1.AutoSize = true;
            this.flowLayoutPanel1.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.tableLayoutPanel1.SetColumnSpan(this.flowLayoutPanel1, 4);
            this.flowLayoutPanel1.Controls.Add(this.LParetoFrom);
            this.flowLayoutPanel1.Controls.Add(this.QuantilBox);
            this.flowLayoutPanel1.Controls.Add(this.percent2);
            this.flowLayoutPanel1.Controls.Add(this.LParetoApply);
            this.flowLayoutPanel1.Location = new System.Drawing.Point(0, 66);
            this.flowLayoutPanel1.Margin = new System.Windows.Forms.Padding(0);
            this.flowLayoutPanel1.Name = "flowLayoutPanel1";
            this.flowLayoutPanel1.Size = new System.Drawing.Size(254, 22);
            this.flowLayoutPanel1.TabIndex = 50;
            this.flowLayoutPanel1.WrapContents = false;
            // 
            // LParetoFrom
            // 
            this.LParetoFrom.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)));
            this.LParetoFrom.AutoSize = true;
            this.LParetoFrom.BackColor = System.Drawing.Color.Transparent;
            this.LParetoFrom.Location = new System.Drawing.Point(3, 3);
            this.LParetoFrom.Margin = new System.Windows.Forms.Padding(3, 3, 0, 3);
            this.LParetoFrom.Name = "LParetoFrom";
            this.LParetoFrom.Size = new System.Drawing.Size(42, 16);
            this.LParetoFrom.TabIndex = 45;
            this.LParetoFrom.Text = "ab dem";
            this.LParetoFrom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // QuantilBox
            // 
            this.QuantilBox.EmptyStringValue = Double.NaN;
            this.QuantilBox.ErrorProvider = this.errorProvider1;
            this.QuantilBox.Location = new System.Drawing.Point(48, 1);
            this.QuantilBox.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.QuantilBox.MaxExclusive = false;
            this.QuantilBox.MaxValue = 100D;
            this.QuantilBox.MinExclusive = false;
            this.QuantilBox.MinValue = 0D;
            this.QuantilBox.Name = "QuantilBox";
            this.QuantilBox.Size = new System.Drawing.Size(68, 20);
            this.QuantilBox.TabIndex = 46;
            this.QuantilBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // percent2
            // 
            this.percent2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)));
            this.percent2.AutoSize = true;
            this.percent2.Location = new System.Drawing.Point(119, 3);
            this.percent2.Margin = new System.Windows.Forms.Padding(0, 3, 0, 3);
            this.percent2.Name = "percent2";
            this.percent2.Size = new System.Drawing.Size(15, 16);
            this.percent2.TabIndex = 47;
            this.percent2.Text = "%";
            this.percent2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // LParetoApply
            // 
            this.LParetoApply.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)));
            this.LParetoApply.AutoSize = true;
            this.LParetoApply.Location = new System.Drawing.Point(134, 3);
            this.LParetoApply.Margin = new System.Windows.Forms.Padding(0, 3, 3, 3);
            this.LParetoApply.Name = "LParetoApply";
            this.LParetoApply.Size = new System.Drawing.Size(117, 16);
            this.LParetoApply.TabIndex = 48;
            this.LParetoApply.Text = "Quantil Pareto verteilen";
            this.LParetoApply.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // LExponent
            // 
            this.LExponent.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)));
            this.LExponent.BackColor = System.Drawing.Color.Transparent;
            this.LExponent.Location = new System.Drawing.Point(3, 88);
            this.LExponent.Name = "LExponent";
            this.LExponent.Size = new System.Drawing.Size(80, 22);
            this.LExponent.TabIndex = 50;
            this.LExponent.Text = "Exponent";
            this.LExponent.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cur2
            // 
            this.cur2.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)));
            this.cur2.AutoSize = true;
            this.cur2.Location = new System.Drawing.Point(243, 44);
            this.cur2.Name = "cur2";
            this.cur2.Size = new System.Drawing.Size(13, 22);
            this.cur2.TabIndex = 44;
            this.cur2.Text = "€";
            this.cur2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // LHoehe
            // 
            this.LHoehe.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)));
            this.LHoehe.AutoSize = true;
            this.LHoehe.BackColor = System.Drawing.Color.Transparent;
            this.LHoehe.Location = new System.Drawing.Point(3, 4);
            this.LHoehe.Margin = new System.Windows.Forms.Padding(3, 4, 3, 0);
            this.LHoehe.Name = "LHoehe";
            this.LHoehe.Size = new System.Drawing.Size(80, 18);
            this.LHoehe.TabIndex = 37;
            this.LHoehe.Text = "Erwartungswert";
            this.LHoehe.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // percent1
            // 
            this.percent1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)));
            this.percent1.AutoSize = true;
            this.percent1.Location = new System.Drawing.Point(243, 22);
            this.percent1.Name = "percent1";
            this.percent1.Size = new System.Drawing.Size(15, 22);
            this.percent1.TabIndex = 41;
            this.percent1.Text = "%";
            this.percent1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // StdAbwAbsolute
            // 
            this.StdAbwAbsolute.EmptyStringValue = Double.NaN;
            this.StdAbwAbsolute.ErrorProvider = this.errorProvider1;
            this.StdAbwAbsolute.Location = new System.Drawing.Point(137, 45);
            this.StdAbwAbsolute.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.StdAbwAbsolute.MaxExclusive = false;
            this.StdAbwAbsolute.MinExclusive = false;
            this.StdAbwAbsolute.MinValue = 0D;
            this.StdAbwAbsolute.Name = "StdAbwAbsolute";
            this.StdAbwAbsolute.Size = new System.Drawing.Size(100, 20);
            this.StdAbwAbsolute.TabIndex = 43;
            this.StdAbwAbsolute.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.StdAbwAbsolute.ValueValidated += new Evdavik.BaseCtrl.DoubleBox.ValueValidatedEventHandler(this.StdAbwAbsolute_ValueValidated);
            // 
            // cur1
            // 
            this.cur1.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)));
            this.cur1.AutoSize = true;
            this.cur1.Location = new System.Drawing.Point(243, 0);
            this.cur1.Name = "cur1";
            this.cur1.Size = new System.Drawing.Size(13, 22);
            this.cur1.TabIndex = 39;
            this.cur1.Text = "€";
            this.cur1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // LStreuung
            // 
            this.LStreuung.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)));
            this.LStreuung.AutoSize = true;
            this.LStreuung.Location = new System.Drawing.Point(3, 22);
            this.LStreuung.Name = "LStreuung";
            this.tableLayoutPanel1.SetRowSpan(this.LStreuung, 2);
            this.LStreuung.Size = new System.Drawing.Size(108, 44);
            this.LStreuung.TabIndex = 42;
            this.LStreuung.Text = "Standardabweichung";
            this.LStreuung.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // hoehe
            // 
            this.hoehe.EmptyStringValue = Double.NaN;
            this.hoehe.ErrorProvider = this.errorProvider1;
            this.hoehe.Location = new System.Drawing.Point(137, 1);
            this.hoehe.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.hoehe.MaxExclusive = false;
            this.hoehe.MinExclusive = false;
            this.hoehe.Name = "hoehe";
            this.hoehe.Size = new System.Drawing.Size(100, 20);
            this.hoehe.TabIndex = 38;
            this.hoehe.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            // 
            // RadioRelative
            // 
            this.RadioRelative.AutoSize = true;
            this.RadioRelative.Location = new System.Drawing.Point(117, 26);
            this.RadioRelative.Margin = new System.Windows.Forms.Padding(3, 4, 3, 3);
            this.RadioRelative.Name = "RadioRelative";
            this.RadioRelative.Size = new System.Drawing.Size(14, 13);
            this.RadioRelative.TabIndex = 45;
            this.RadioRelative.CheckedChanged += new System.EventHandler(this.RadioRelative_CheckedChanged);
            // 
            // StdAbwRelative
            // 
            this.StdAbwRelative.EmptyStringValue = Double.NaN;
            this.StdAbwRelative.ErrorProvider = this.errorProvider1;
            this.StdAbwRelative.Location = new System.Drawing.Point(137, 23);
            this.StdAbwRelative.Margin = new System.Windows.Forms.Padding(3, 1, 3, 1);
            this.StdAbwRelative.MaxExclusive = false;
            this.StdAbwRelative.MinExclusive = false;
            this.StdAbwRelative.Name = "StdAbwRelative";
            this.StdAbwRelative.Size = new System.Drawing.Size(62, 20);
            this.StdAbwRelative.TabIndex = 40;
            this.StdAbwRelative.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
            this.StdAbwRelative.ValueValidated += new Evdavik.BaseCtrl.DoubleBox.ValueValidatedEventHandler(this.StdAbwRelative_ValueValidated);
            // 
            // RadioAbsolute
            // 
            this.RadioAbsolute.AutoSize = true;
            this.RadioAbsolute.Location = new System.Drawing.Point(117, 48);
            this.RadioAbsolute.Margin = new System.Windows.Forms.Padding(3, 4, 3, 3);
            this.RadioAbsolute.Name = "RadioAbsolute";
            this.RadioAbsolute.Size = new System.Drawing.Size(14, 13);
            this.RadioAbsolute.TabIndex = 46;
            // 
            // EditorParetoNormal
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink;
            this.Controls.Add(this.tableLayoutPanel1);
            this.Name = "EditorParetoNormal";
            this.Size = new System.Drawing.Size(267, 116);
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.flowLayoutPanel1.ResumeLayout(false);
            this.flowLayoutPanel1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.errorProvider1)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }

    [XmlType("Pareto")]
    public class IllustratePareto : Illustration
    {
        private double m_grenze;

        private double m_potenz;

        public IllustratePareto()
        {
            // Defaults give an expected value of 1 * 3 / (3 - 1) = 1.5.
            this.m_potenz = 3.0;
            this.m_grenze = 1.0;
        }

        /// <summary>
        /// The currency argument is not used; grenze is shown with at most one decimal.
        /// </summary>
        public override string Description(INumberConvertible<double> currency) => $"Pareto verteilt mit Minimum ={grenze:0.#} und Potenz ={potenz}";

        /// <summary>
        /// The order is potenz, then grenze.
        /// </summary>
        public override string HtmlFormula() => $"<html>Par({m_potenz},{m_grenze})</html>";

        public override double Erwartungswert()
        {
            // For an exponent of 1 or less the mean diverges, so infinity is returned instead of
            // dividing by zero or getting a negative value.
            if (m_potenz <= 1.0)
                return Double.PositiveInfinity;
            return m_grenze * m_potenz / (m_potenz - 1.0);
        }

        /// <summary>
        /// An exponent of exactly 1 counts as not empty even though Erwartungswert returns infinity
        /// for it.
        /// </summary>
        public override bool IsEmpty() => (m_grenze <= 0.0) || (m_potenz < 1.0);

        public double grenze
        {
            get => m_grenze;
            set
            {
                if (m_grenze != value)
                {
                    m_grenze = value;
                    OnPropertyChanged("grenze");
                }
            }
        }

        public double potenz
        {
            get => m_potenz;
            set
            {
                if (m_potenz != value)
                {
                    m_potenz = value;
                    OnPropertyChanged("potenz");
                }
            }
        }

        public bool ShouldSerializegrenze() => m_grenze != 0.0;

        /// <summary>
        /// Zero values are not written; on reading, the constructor defaults of 3 and 1 stay in
        /// place.
        /// </summary>
        public bool ShouldSerializepotenz() => m_potenz != 0.0;
    }
}
