/*
 * Edits a duration as years, months and days and shows the end date it reaches from a start
 * reference, keeping both views in step in either direction. Spinner edits recompute the picker's
 * date and raise DurationChanged. A picker edit is turned back into a span through the Span
 * setter, which fills the spinners and raises the event once. The flags m_setdate and m_setspan
 * mark which side is being written, so the other side's handlers do not echo the change back.
 */
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Basics;
using Evdavik.Services;

using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace norlebex.Divers
   {
   public class DurationControl : UserControl, ICultureChanged
      {
      public delegate void DurationChangedEventHandler();
      public event DurationChangedEventHandler DurationChanged;

      /// <summary>
      /// True while the picker's date is being written by code or handled, so the two directions do
      /// not trigger each other.
      /// </summary>
      protected bool m_setdate;
      /// <summary>
      /// True while the Span setter fills the spinners; their handlers then skip, and the setter
      /// raises DurationChanged itself.
      /// </summary>
      protected bool m_setspan;
      protected DateTime m_Start;

      public DurationControl()
         {
         m_setspan = false;
         m_setdate = false;
         // Dieser Aufruf ist für den Komponenten-Designer erforderlich.
         InitializeComponent();

         // Initialisierungen nach dem Aufruf von InitializeComponent
         ResourceCulture.Handle(this);
         SetStyle(ControlStyles.SupportsTransparentBackColor, true);
         BackColor = System.Drawing.Color.Transparent;

         // Take is added to TextChanged before the change handler, so typed text is already in
         // Value when the handler reads Span.
         Tage.TextChanged += Take;
         Tage.TextChanged += new System.EventHandler(Tage_ValueChanged);
         Tage.ValueChanged += new System.EventHandler(Tage_ValueChanged);
         Monate.TextChanged += Take;
         Monate.TextChanged += new System.EventHandler(Monate_ValueChanged);
         Monate.ValueChanged += new System.EventHandler(Monate_ValueChanged);
         Jahre.TextChanged += Take;
         Jahre.TextChanged += new System.EventHandler(Jahre_ValueChanged);
         Jahre.ValueChanged += new System.EventHandler(Jahre_ValueChanged);

         DateTimePicker1.ValueChanged += new System.EventHandler(DateTimePicker1_ValueChanged);
         }

      /// <summary>
      /// A user edit of the end date becomes a span measured from m_Start. Inside the Span setter,
      /// UpdateEnd sees m_setdate set and leaves the picker alone, so the date the user picked is
      /// not rewritten.
      /// </summary>
      private void DateTimePicker1_ValueChanged(object sender, EventArgs e)
         {
         if (!m_setdate)
            {
            m_setdate = true;
            Span = new DaySpan(Kalender.Default, m_Start, DateTimePicker1.Value);
            }
         m_setdate = false;
         }

      //Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
      protected override void Dispose(bool disposing)
         {
         if (disposing)
            {
            if (components != null)
               {
               components.Dispose();
               }
            }
         base.Dispose(disposing);
         }

      //Wird vom Windows Form-Designer benötigt.
      private System.ComponentModel.IContainer components;

      // Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich
      // Sie kann mit dem Windows Form-Designer modifiziert werden.  
      // Verwenden Sie nicht den Code-Editor zur Bearbeitung.
      [System.Diagnostics.DebuggerStepThrough()]
      private void InitializeComponent()
         {
         LabelMain = new System.Windows.Forms.Label();
         Label2 = new System.Windows.Forms.Label();
         DateTimePicker1 = new System.Windows.Forms.DateTimePicker();
         Jahre = new System.Windows.Forms.NumericUpDown();
         Monate = new System.Windows.Forms.NumericUpDown();
         Tage = new System.Windows.Forms.NumericUpDown();
         ((System.ComponentModel.ISupportInitialize)Jahre).BeginInit();
         ((System.ComponentModel.ISupportInitialize)Monate).BeginInit();
         ((System.ComponentModel.ISupportInitialize)Tage).BeginInit();
         SuspendLayout();
         // 
         // LabelMain
         // 
         LabelMain.Location = new System.Drawing.Point(0, 4);
         LabelMain.Name = "LabelMain";
         LabelMain.Size = new System.Drawing.Size(100, 14);
         LabelMain.TabIndex = 0;
         LabelMain.Text = "bis";
         LabelMain.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
         // 
         // Label2
         // 
         Label2.Location = new System.Drawing.Point(-4, 24);
         Label2.Name = "Label2";
         Label2.Size = new System.Drawing.Size(104, 14);
         Label2.TabIndex = 1;
         Label2.Text = "Jahre/Monate/Tage";
         Label2.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
         // 
         // DateTimePicker1
         // 
         DateTimePicker1.Format = System.Windows.Forms.DateTimePickerFormat.Short;
         DateTimePicker1.Location = new System.Drawing.Point(100, 0);
         DateTimePicker1.Name = "DateTimePicker1";
         DateTimePicker1.Size = new System.Drawing.Size(82, 20);
         DateTimePicker1.TabIndex = 2;
         // 
         // Jahre
         // 
         Jahre.Location = new System.Drawing.Point(100, 22);
         Jahre.Name = "Jahre";
         Jahre.Size = new System.Drawing.Size(38, 20);
         Jahre.TabIndex = 3;
         Jahre.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
         // 
         // Monate
         // 
         Monate.Location = new System.Drawing.Point(140, 22);
         Monate.Name = "Monate";
         Monate.Size = new System.Drawing.Size(38, 20);
         Monate.TabIndex = 4;
         Monate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
         // 
         // Tage
         // 
         Tage.Location = new System.Drawing.Point(180, 22);
         Tage.Name = "Tage";
         Tage.Size = new System.Drawing.Size(38, 20);
         Tage.TabIndex = 5;
         Tage.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
         // 
         // DurationControl
         // 
         Controls.Add(Tage);
         Controls.Add(Monate);
         Controls.Add(Jahre);
         Controls.Add(DateTimePicker1);
         Controls.Add(Label2);
         Controls.Add(LabelMain);
         Name = "DurationControl";
         Size = new System.Drawing.Size(220, 44);
         ((System.ComponentModel.ISupportInitialize)Jahre).EndInit();
         ((System.ComponentModel.ISupportInitialize)Monate).EndInit();
         ((System.ComponentModel.ISupportInitialize)Tage).EndInit();
         ResumeLayout(false);

         }

      internal System.Windows.Forms.Label LabelMain;
      internal System.Windows.Forms.Label Label2;
      internal System.Windows.Forms.DateTimePicker DateTimePicker1;
      internal System.Windows.Forms.NumericUpDown Jahre;
      internal System.Windows.Forms.NumericUpDown Monate;
      internal System.Windows.Forms.NumericUpDown Tage;

      /// <summary>Takes the text typed into a box into its value, as .NET's NumericUpDown.Value does when the handlers read it (Mono's
      /// takes it only on Return or a click elsewhere, not on Tab).</summary>
      static void Take(object sender, EventArgs e)
         {
         // Text that does not parse leaves the value as it was; a parsed number is clamped into
         // range, so with the default limits of 0 to 100, typing 150 gives 100 and -3 gives 0.
         var box = (NumericUpDown)sender;
         if (decimal.TryParse(box.Text, out var v))
            box.Value = Math.Min(box.Maximum, Math.Max(box.Minimum, v));
         }

      /// <summary>
      /// A user edit recomputes the end date and notifies listeners; during the Span setter both
      /// are skipped.
      /// </summary>
      private void Jahre_ValueChanged(object sender, EventArgs e)
         {
         if (!m_setspan)
            {
            UpdateEnd();
            DurationChanged?.Invoke();
            }
         }

      private void Monate_ValueChanged(object sender, EventArgs e)
         {
         if (!m_setspan)
            {
            UpdateEnd();
            DurationChanged?.Invoke();
            }
         }

      public void OnCultureChanged()
         {
         var lts = Central.Instance.Translator();
         LabelMain.Text = lts["VC.Bis"];
         Label2.Text = lts["VC.JahreMonateTage"];
         }

      private void Tage_ValueChanged(object sender, EventArgs e)
         {
         if (!m_setspan)
            {
            UpdateEnd();
            DurationChanged?.Invoke();
            }
         }

      protected void UpdateEnd()
         {
         if (!m_setdate)
            {
            m_setdate = true;
            // The picker shows the day before the date Increase returns, for example 31 January
            // when Increase returns 1 February.
            DateTimePicker1.Value = Span.Increase(m_Start) - new TimeSpan(1, 0, 0, 0);
            m_setdate = false;
            }
         }

      [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
      public DaySpan Span
         {
         get
            {
            var years = Convert.ToInt32(Jahre.Value);
            var months = Convert.ToInt32(Monate.Value);
            var days = Convert.ToInt32(Tage.Value);
            return new DaySpan(years, months, days);
            }
         // Spinners are filled while m_setspan blocks their handlers, then DurationChanged fires
         // once and the end date is recomputed unless a picker edit is in progress.
         set
            {
            m_setspan = true;
            Jahre.Value = value.years;
            Monate.Value = value.months;
            Tage.Value = value.days;
            DurationChanged?.Invoke();
            UpdateEnd();
            m_setspan = false;
            }
         }

      [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
      public DateTime StartReference
         {
         get => m_Start;
         // A new start moves the end date but keeps the span, and raises no DurationChanged.
         set
            {
            m_Start = value;
            UpdateEnd();
            }
         }

      /// <summary>
      /// Text maps to the leading label, so setting Text relabels the control.
      /// </summary>
      public override string Text
         {
         get => LabelMain.Text;
         set => LabelMain.Text = value;
         }

      }

   }
