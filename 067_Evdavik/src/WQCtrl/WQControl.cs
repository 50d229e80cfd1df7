/*
 * Shows one question as a group box with a number label, a title, an optional comment text,
 * radio-button choices, an optional weight drop-down and an optional remark box. Callers register
 * answers with AddChoice and weights with AddWeight. They then call InitChoices and, if needed,
 * InitWeights. OnLayout then sizes everything through DoLayout. The answer is read back through
 * antwort, which is backed by a RadioCollection keyed on each choice's value. The weight is read
 * through gewicht, which maps the drop-down's selected index to a weight value.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using System.Collections.Generic;

using Evdavik;
using Evdavik.Services;
using Evdavik.BaseCtrl;

namespace WQCtrl
{
	public class WQControl : BaseControl
	{
		private Label Frage;
		private ComboBox gewichtbox;
		private System.Windows.Forms.GroupBox GroupBox1;

		/// <summary>
		/// Maps each created radio button to its choice value; antwort reads and sets the checked
		/// value through it.
		/// </summary>
		protected RadioCollection<int?> buttons;
		private System.ComponentModel.IContainer components;

        // Ein Identifikator der Frage, z.B. die Nummer
        private string identifier;

		/// <summary>
		/// Choices stay here in insertion order, which is also their order on screen.
		/// </summary>
		private List<choice> m_choices;

		/// <summary>
		/// Horizontal indent of each choice input inside the comment's column, which leaves room
		/// for a choice's Label to the left.
		/// </summary>
		protected int m_leftoffset;

		public Label Titel {
			get; private set;
		}

		public Label comment {
			get; private set;
		}

		protected TextBox   m_Remark;
		protected Label m_RemarkLabel;
		/// <summary>
		/// Zero means no remark box; set it before InitChoices, because only that method creates
		/// the remark controls.
		/// </summary>
		protected int	m_RemarkLines;
		protected int	m_topoffset;

		private List<choice> m_weights;

		#region "Initialization"

		public WQControl()
		{
			InitializeComponent();
			m_choices	= new List<choice>();
			m_weights	= new List<choice>();
			buttons		= new RadioCollection<int?>();

			// The default number text comes from the translator; the parameterised constructor
			// overwrites it with nrtext.
			Frage.Text = Central.Instance.Translator() ["Frage"];

			comment.BackColor = BaseColors.ContrastBackground;
			comment.ForeColor = BaseColors.LighterForeground;

			Titel.BackColor = BaseColors.Background;
			Titel.ForeColor = BaseColors.Foreground;
		}

		public WQControl(string id, string nrtext, string titel, string comment = null) : this()
		{
			Left = 2;
			identifier = id;
			Frage.Text = nrtext;
			Titel.Text = titel;
			this.comment.Text = comment;
			Dock = DockStyle.Top;
		}

		/// <param name="index">This is the index of the answer committed by the user. -1 is reserved for the "none"-case.</param>
		public void AddChoice(int index, int value, string text)	=> m_choices.Add(new choice(index,value,text));

		/// <param name="index">This is the index of the answer committed by the user. -1 is reserved for the "none"-case.</param>
		public void AddWeight(int index, int value, string text)	=> m_weights.Add(new choice(index,value,text));

		#endregion

		#region "Layouting"

		/// <summary>
		/// Für jede Auswahl muss ein RadioButton erzeugt werden.
		/// Diese Funktion ist auch für Unterklassen hilfreich.
		/// </summary>
		protected virtual void CreateChoice(choice c)
		{
			// A negative index is the "none" answer, so it gets no button and only supplies a
			// fallback value to antwort.
			if (c.index >= 0) c.Input = new RadioButton() { Text = c.text };
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && (null != components))
				components.Dispose();

			base.Dispose(disposing);
		}

		/// <summary>
		///  this function computes the layout of the children (choices).
		/// </summary>
		protected virtual void DoLayout()
		{
			Graphics G = CreateGraphics();

			// While the weight box is shown, the title gives up its width plus a 10px gap.
			var labelcomment = gewichtbox.Visible ? gewichtbox.Width + 10 : 0;

			int h;

			// Example: group box 392 wide, Frage at the default label width 100, weights hidden:
			// 392-100-0-20 = 272. With weights shown the result is 170. It never drops below 50.
			var s = new SizeF(Math.Max(50, GroupBox1.Width - Frage.Width - labelcomment - 20), 10000);
			h = (int) Math.Round(Math.Max(23.0, G.MeasureString(Titel.Text, Titel.Font, s).Height + 4));
			Titel.Size		= new Size((int)Math.Round(s.Width), h);
			Titel.Location	= new Point(112,10);
            comment.Top = Titel.Bottom + 7;

			if ("" != comment.Text)
			{
				s = new SizeF(comment.Width, 10000);
				h = (int) Math.Round(Math.Max(24.0, G.MeasureString(comment.Text, comment.Font, s).Height + 4));
				comment.Height = h;
				comment.Visible = true;
			}
			else
			{
				comment.Height=0;
				comment.Visible = false;
			}

			// Choices stack downward from below the comment, plus m_topoffset.
			int Height = comment.Bottom + m_topoffset;
			foreach (var c in m_choices)
			{
				if (null!=c.Input)
				{
					//geschätzt:
					h = (int) Math.Round(20.0 + 12.0 * (int) (G.MeasureString(c.Input.Text, c.Input.Font).Width / (GroupBox1.Width - 40 - m_leftoffset)));
					// The height is 20 plus 12 per full line of overflow. With a group box 392
					// wide and offset 0, the divisor is 352, so a 500px text gives 20+12*1 = 32.
					c.Input.SetBounds(comment.Left + m_leftoffset, Height, comment.Width - m_leftoffset, h);
					if (null!=c.Label)
					{
						c.Label.Location = new Point(comment.Left, Height);
						c.Label.Height = c.Input.Height;
					}
					Height += h;
				}
			}

			// The remark row sits below the last choice, and its label takes width from the text
			// box.
			if (0 < m_RemarkLines)
			{
				m_RemarkLabel.Left	 = comment.Left;
				m_RemarkLabel.Top	 = Height;
				m_Remark.Top	 = Height;
				m_Remark.Left	 = m_RemarkLabel.Right;
				m_Remark.Width	 = comment.Width - m_RemarkLabel.Width;
				if (m_RemarkLines > 1)
				{
					m_Remark.Multiline	 = true;
					m_Remark.ScrollBars = ScrollBars.Vertical;
				}
				// Each remark line is given 20px, so RemarkLines 3 gives 60px with a vertical
				// scrollbar.
				m_Remark.Height = m_RemarkLines * 20;
				Height += m_Remark.Height;
			}

			GroupBox1.Height = Height + 4;
			GroupBox1.Width = Width - 4;
			GroupBox1.Location = new Point(2,0);

			// The control's own height follows the stacked content, so controls docked at the top
			// line up one below another.
			this.Height = GroupBox1.Bottom + 4;
			G.Dispose();
		}

		/// <summary>
		///  initialicing choices - Layouter (eigene Ansicht) muss für InitChoice überschrieben werden.
		/// </summary>
		public void InitChoices()
		{
            // Controls are collected first and added to the group box in one AddRange call.
            var buffer = new List<Control>();
            foreach (var c in m_choices)
            {
                CreateChoice(c);
                if (c.Label != null) buffer.Add(c.Label);
                if (c.Input != null)
                {
                    buffer.Add(c.Input);
                    var rb = c.Input as RadioButton;
                    // Only RadioButton inputs join the collection, so a subclass's CreateChoice
                    // may produce other controls that antwort ignores.
                    if (rb != null) buttons.add(rb, c.value);
                }
            }
            if (m_RemarkLines > 0)
            {
                // A label set earlier through RemarkLabel is kept; otherwise it defaults to
                // "Notiz".
                if (m_RemarkLabel == null) m_RemarkLabel = new Label() { Size = new Size(40, 20), Text = "Notiz" };
                buffer.Add(m_RemarkLabel);
                if (m_Remark == null) m_Remark = new TextBox();
                buffer.Add(m_Remark);
            }
            GroupBox1.Controls.AddRange(buffer.ToArray());
		}

		#region "designer-generated code"
		[System.Diagnostics.DebuggerStepThrough()]
		private void InitializeComponent()
		{
			this.GroupBox1 = new System.Windows.Forms.GroupBox();
			this.gewichtbox = new System.Windows.Forms.ComboBox();
			this.Frage = new System.Windows.Forms.Label();
			this.comment = new System.Windows.Forms.Label();
			this.Titel = new System.Windows.Forms.Label();
			GroupBox1.SuspendLayout();
			SuspendLayout();
			//
			//GroupBox1
			//
			this.GroupBox1.Anchor = ((AnchorStyles)(AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right));
			this.GroupBox1.BackColor = System.Drawing.Color.Transparent;
			this.GroupBox1.Controls.AddRange(new System.Windows.Forms.Control[] { this.gewichtbox, this.Frage, this.comment, this.Titel});
			this.GroupBox1.Name = "GroupBox1";
			this.GroupBox1.Size = new System.Drawing.Size(392, 88);
			this.GroupBox1.TabIndex = 0;
			this.GroupBox1.TabStop = false;
			//
			//gewichtbox
			//
			this.gewichtbox.Anchor = AnchorStyles.Top | AnchorStyles.Right;
			this.gewichtbox.DropDownStyle = ComboBoxStyle.DropDownList;
			this.gewichtbox.Location = new Point(292, 12);
			this.gewichtbox.Name = "gewichtbox";
			this.gewichtbox.Size = new System.Drawing.Size(92, 21);
			this.gewichtbox.TabIndex = 0;
			this.gewichtbox.Visible = false;

			//
			//Frage
			//
			this.Frage.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
			this.Frage.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.0F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.Frage.Location = new System.Drawing.Point(8, 8);
			this.Frage.Name = "Frage";
			this.Frage.TabIndex = 2;
			this.Frage.Text = "Label3";
			//
			//comment
			//
			this.comment.Anchor = ((AnchorStyles)(AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right));
			this.comment.BackColor = Color.LightSteelBlue;
			this.comment.Font = new System.Drawing.Font("Microsoft Sans Serif", 9.0F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.comment.ForeColor = System.Drawing.Color.FromArgb(((int)(((byte)(0)))), ((int)(((byte)(51)))), ((int)(((byte)(0)))));
			this.comment.Location = new System.Drawing.Point(8, 40);
			this.comment.Name = "comment";
			this.comment.Size = new System.Drawing.Size(376, 32);
			this.comment.TabIndex = 1;
			this.comment.Text = "Label2";
			this.comment.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.comment.UseMnemonic = false;
			//
			//Titel
			//
			this.Titel.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
			this.Titel.BackColor = Color.SteelBlue;
			this.Titel.Font = new System.Drawing.Font("Microsoft Sans Serif", 11.0F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.Titel.ForeColor = System.Drawing.Color.WhiteSmoke;
			this.Titel.Location = new System.Drawing.Point(112, 10);
			this.Titel.Name = "Titel";
			this.Titel.Size = new System.Drawing.Size(175, 23);
			this.Titel.TabIndex = 0;
			this.Titel.Text = "Label1";
			this.Titel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.Titel.UseMnemonic = false;

			//
			//WQControl
			//
			this.BackColor = System.Drawing.SystemColors.Window;
			this.Controls.AddRange(new System.Windows.Forms.Control[] { this.GroupBox1});
			this.Name = "WQControl";
			this.Size = new System.Drawing.Size(396, 96);

			GroupBox1.ResumeLayout(false);
			ResumeLayout(false);
		}
		#endregion

		/// <summary>
		///  initialicing weights
		/// </summary>
		public void InitWeights()
		{
			// Items are added in m_weights order, so a weight's index must equal its position
			// among the non-negative entries for gewicht to map correctly.
			gewichtbox.Visible = true;
			gewichtbox.Items.Clear();
			foreach (var c in m_weights)
			{
				if (c.index >= 0) gewichtbox.Items.Add(c.text);
			}
		}

		protected override void OnLayout(LayoutEventArgs levent)
		{
			base.OnLayout(levent);
            // Layout is skipped until at least one choice exists, and always in the designer.
            if (!DesignMode && m_choices.Count > 0) DoLayout();
		}

		#endregion "Layouting"

		#region "events"

		public int? antwort
		{
			get
			{
				var result = buttons.check;
				// When nothing is checked, the value of the last choice with index -1 is returned;
				// without such a choice the result is null.
				if (!result.HasValue)
					foreach (var i in m_choices)
						if (i.index == -1) result = i.value;
				return result;
			}

            set { buttons.check = value; }
		}

		#endregion

		#region "getters / setters"

		public int? gewicht
		{
			get
			{
				if (m_weights.Count > 0)
					foreach (var i in m_weights)
						if (i.index == gewichtbox.SelectedIndex) return i.value;
				return null;
			}

			set
			{
				if (m_weights.Count>0)
				{
					// The first weight with a matching value wins; when none matches, the
					// selection is cleared to -1.
					foreach (var i in m_weights) if (i.value == value)
					{
						gewichtbox.SelectedIndex = i.index;
						return;
					}
					gewichtbox.SelectedIndex = -1;
				}
			}
		}

		public int LabelOffset {
			get { return m_leftoffset; }
			set { m_leftoffset = value; }
		}

		/// <summary>
		/// Dies ist die laufende Nummer für die Fragen
		/// </summary>
		public string nr {
			get { return identifier; }
		}

		public string Remark {
			// m_Remark exists only after InitChoices has run with RemarkLines above zero.
			get { return m_Remark.Text; }
			set { m_Remark.Text = value ; }
		}

		public string RemarkLabel {
			get { return m_RemarkLabel.Text; }
			set {
				// The label can be created here before InitChoices, which then reuses it.
				if (m_RemarkLabel == null)
				{
					m_RemarkLabel			 = new Label();
					m_RemarkLabel.Size		 = new Size(40, 20);
				}
				m_RemarkLabel.Text = value;
			}
		}

		public int RemarkLines {
			get { return m_RemarkLines; }
			set { m_RemarkLines = value; }
		}

		#endregion

		/// <summary>
		/// index is the user-facing answer position, with -1 for "none". value is what antwort or
		/// gewicht returns. Input and Label are set by CreateChoice.
		/// </summary>
		protected class choice
		{
			public readonly int index;
			public Control Input;
			public Control Label;
			public readonly string text;
			public readonly int value;

			public choice(int index, int value, string text)
			{
				this.index = index;
				this.value = value;
				this.text = text;
			}
		}
	}
}
