/*
 * Builds the line section of a style editor as a StylePanel. The constructor fills four
 * owner-drawn lists with width, dash style, and start and end cap choices, each led by an entry
 * built from null. It binds those lists and a colour picker to style keys through PropertyName and
 * appends them to the inherited m_stylecontrols list. OnCultureChanged replaces the German
 * captions with translated text.
 */
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;


namespace Evdavik.StyleEditor
{
	public class EditLine : StylePanel, ICultureChanged
	{
		public EditLine() : 
			base()
		{
			InitializeComponent();
			// The width list has index 0 from null, then widths 1 to 4 in steps of 1.
			LineWidthBox.Items.Add(new PaintLine(null));
			LineWidthBox.Items.Add(new PaintLine(1.0f));
			LineWidthBox.Items.Add(new PaintLine(2.0f));
			LineWidthBox.Items.Add(new PaintLine(3.0f));
			LineWidthBox.Items.Add(new PaintLine(4.0f));
			this.LineWidthBox.PropertyName = "LineWidth";
			// The dash list has index 0 from null, then Solid, Dash, Dot, DashDot and DashDotDot.
			LineStyleBox.Items.Add(new PaintStyle(null));
			LineStyleBox.Items.Add(new PaintStyle(DashStyle.Solid));
			LineStyleBox.Items.Add(new PaintStyle(DashStyle.Dash));
			LineStyleBox.Items.Add(new PaintStyle(DashStyle.Dot));
			LineStyleBox.Items.Add(new PaintStyle(DashStyle.DashDot));
			LineStyleBox.Items.Add(new PaintStyle(DashStyle.DashDotDot));
			this.LineStyleBox.PropertyName = "LineStyle";
			// Both arrow lists offer the same six entries, a null one and five CustomLineCaps.
			// They differ only in the bool passed to ArrowStyle: false here for the list bound to
			// ArrowEnd, and true below for ArrowStart.
			ArrowCapBoxEnd.Items.Add(new ArrowStyle(null, false));
			ArrowCapBoxEnd.Items.Add(new ArrowStyle(CustomLineCaps.Solid, false));
			ArrowCapBoxEnd.Items.Add(new ArrowStyle(CustomLineCaps.SmallArrow, false));
			ArrowCapBoxEnd.Items.Add(new ArrowStyle(CustomLineCaps.BigArrow, false));
			ArrowCapBoxEnd.Items.Add(new ArrowStyle(CustomLineCaps.SmallArrowFilled, false));
			ArrowCapBoxEnd.Items.Add(new ArrowStyle(CustomLineCaps.BigArrowFilled, false));
			ArrowCapBoxEnd.PropertyName = "ArrowEnd";
			ArrowCapBoxAnfang.Items.Add(new ArrowStyle(null, true));
			ArrowCapBoxAnfang.Items.Add(new ArrowStyle(CustomLineCaps.Solid, true));
			ArrowCapBoxAnfang.Items.Add(new ArrowStyle(CustomLineCaps.SmallArrow, true));
			ArrowCapBoxAnfang.Items.Add(new ArrowStyle(CustomLineCaps.BigArrow, true));
			ArrowCapBoxAnfang.Items.Add(new ArrowStyle(CustomLineCaps.SmallArrowFilled, true));
			ArrowCapBoxAnfang.Items.Add(new ArrowStyle(CustomLineCaps.BigArrowFilled, true));
			ArrowCapBoxAnfang.PropertyName = "ArrowStart";
			this.LineColor.PropertyName = "LineColor";
			// Controls are registered as width, style, start cap, end cap, colour; the start-cap
			// box comes before the end-cap box here even though it sits below it in the layout.
			m_stylecontrols.Add(LineWidthBox);
			m_stylecontrols.Add(LineStyleBox);
			m_stylecontrols.Add(ArrowCapBoxAnfang);
			m_stylecontrols.Add(ArrowCapBoxEnd);
			m_stylecontrols.Add(LineColor);
            Evdavik.Basics.ResourceCulture.Handle(this);
        }
		#region ICultureChanged Members
		public void OnCultureChanged()
		{
			// Captions are looked up by key, with labelAnfang taking Style.Begin and labelEnde
			// taking Style.End.
			ILocalizeString T = Evdavik.Services._CentralServices.Translator(Central.Instance);
			this.labelColor.Text = T["Style.Color"];
			this.labelAnfang.Text = T["Style.Begin"];
			this.labelEnde.Text = T["Style.End"];
			this.labelWidth.Text = T["Style.Width"];
			this.labelStyle.Text = T["Style.Style"];		
		}
		#endregion
		#region Vom Komponenten-Designer generierter Code
		/// <summary> 
		/// Erforderliche Designervariable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		/// <summary> 
		/// Verwendete Ressourcen bereinigen.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Vom Komponenten-Designer generierter Code
		/// <summary> 
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
			this.ArrowCapBoxEnd = new PaintedListBox();
			this.labelEnde = new System.Windows.Forms.Label();
			this.LineStyleBox = new PaintedListBox();
			this.LineWidthBox = new PaintedListBox();
			this.LineColor = new ColorPicker();
			this.labelStyle = new System.Windows.Forms.Label();
			this.labelWidth = new System.Windows.Forms.Label();
			this.labelColor = new System.Windows.Forms.Label();
			this.ArrowCapBoxAnfang = new PaintedListBox();
			this.labelAnfang = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// ArrowCapBoxEnd
			// 
			this.ArrowCapBoxEnd.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.ArrowCapBoxEnd.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.ArrowCapBoxEnd.FormattingEnabled = true;
			this.ArrowCapBoxEnd.Location = new System.Drawing.Point(61, 94);
			this.ArrowCapBoxEnd.Name = "ArrowCapBoxEnd";
			this.ArrowCapBoxEnd.Size = new System.Drawing.Size(121, 21);
			this.ArrowCapBoxEnd.TabIndex = 18;
			// 
			// labelEnde
			// 
			this.labelEnde.AutoSize = true;
			this.labelEnde.Location = new System.Drawing.Point(5, 101);
			this.labelEnde.Name = "labelEnde";
			this.labelEnde.Size = new System.Drawing.Size(32, 13);
			this.labelEnde.TabIndex = 17;
			this.labelEnde.Text = "Ende";
			// 
			// LineStyleBox
			// 
			this.LineStyleBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.LineStyleBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.LineStyleBox.FormattingEnabled = true;
			this.LineStyleBox.Location = new System.Drawing.Point(61, 67);
			this.LineStyleBox.Name = "LineStyleBox";
			this.LineStyleBox.Size = new System.Drawing.Size(121, 21);
			this.LineStyleBox.TabIndex = 16;
			// 
			// LineWidthBox
			// 
			this.LineWidthBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.LineWidthBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.LineWidthBox.FormattingEnabled = true;
			this.LineWidthBox.Location = new System.Drawing.Point(61, 40);
			this.LineWidthBox.Name = "LineWidthBox";
			this.LineWidthBox.Size = new System.Drawing.Size(121, 21);
			this.LineWidthBox.TabIndex = 15;
			// 
			// LineColor
			// 
			this.LineColor.Location = new System.Drawing.Point(61, 12);
			this.LineColor.Name = "LineColor";
			this.LineColor.Size = new System.Drawing.Size(75, 22);
			this.LineColor.TabIndex = 14;
			// 
			// labelStyle
			// 
			this.labelStyle.AutoSize = true;
			this.labelStyle.Location = new System.Drawing.Point(5, 72);
			this.labelStyle.Name = "labelStyle";
			this.labelStyle.Size = new System.Drawing.Size(21, 13);
			this.labelStyle.TabIndex = 13;
			this.labelStyle.Text = "Stil";
			// 
			// labelWidth
			// 
			this.labelWidth.AutoSize = true;
			this.labelWidth.Location = new System.Drawing.Point(5, 40);
			this.labelWidth.Name = "labelWidth";
			this.labelWidth.Size = new System.Drawing.Size(38, 13);
			this.labelWidth.TabIndex = 12;
			this.labelWidth.Text = "Stärke";
			// 
			// labelColor
			// 
			this.labelColor.AutoSize = true;
			this.labelColor.Location = new System.Drawing.Point(5, 12);
			this.labelColor.Name = "labelColor";
			this.labelColor.Size = new System.Drawing.Size(34, 13);
			this.labelColor.TabIndex = 11;
			this.labelColor.Text = "Farbe";
			// 
			// ArrowCapBoxAnfang
			// 
			this.ArrowCapBoxAnfang.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.ArrowCapBoxAnfang.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.ArrowCapBoxAnfang.FormattingEnabled = true;
			this.ArrowCapBoxAnfang.Location = new System.Drawing.Point(61, 121);
			this.ArrowCapBoxAnfang.Name = "ArrowCapBoxAnfang";
			this.ArrowCapBoxAnfang.Size = new System.Drawing.Size(121, 21);
			this.ArrowCapBoxAnfang.TabIndex = 20;
			// 
			// labelAnfang
			// 
			this.labelAnfang.AutoSize = true;
			this.labelAnfang.Location = new System.Drawing.Point(5, 128);
			this.labelAnfang.Name = "labelAnfang";
			this.labelAnfang.Size = new System.Drawing.Size(41, 13);
			this.labelAnfang.TabIndex = 19;
			this.labelAnfang.Text = "Anfang";
			// 
			// EditLine
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.ArrowCapBoxAnfang);
			this.Controls.Add(this.labelAnfang);
			this.Controls.Add(this.ArrowCapBoxEnd);
			this.Controls.Add(this.labelEnde);
			this.Controls.Add(this.LineStyleBox);
			this.Controls.Add(this.LineWidthBox);
			this.Controls.Add(this.LineColor);
			this.Controls.Add(this.labelStyle);
			this.Controls.Add(this.labelWidth);
			this.Controls.Add(this.labelColor);
			this.Name = "EditLine";
			this.Size = new System.Drawing.Size(192, 154);
			this.ResumeLayout(false);
			this.PerformLayout();
        }
		#endregion
		#endregion

		public PaintedListBox ArrowCapBoxEnd;
		private System.Windows.Forms.Label labelEnde;
		public PaintedListBox LineStyleBox;
		public PaintedListBox LineWidthBox;
		public ColorPicker LineColor;
		private System.Windows.Forms.Label labelStyle;
		private System.Windows.Forms.Label labelWidth;
		private System.Windows.Forms.Label labelColor;
		public PaintedListBox ArrowCapBoxAnfang;
		private System.Windows.Forms.Label labelAnfang;
	}
}
