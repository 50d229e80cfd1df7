/*
 * Builds the fill section of a style editor as a StylePanel. The constructor fills two owner-drawn
 * lists with hatch and gradient choices, gives each of the four editing controls a style key
 * through PropertyName, and appends them to the inherited m_stylecontrols list. OnCultureChanged
 * replaces the designer's German captions with translated ones looked up by key.
 */
using System.Drawing;
using System.Windows.Forms;
using System.Drawing.Drawing2D;

namespace Evdavik.StyleEditor
{
	public class EditFill : StylePanel, ICultureChanged
	{
		public EditFill() : 
			base()
		{
			InitializeComponent();
			// Index 0 holds an entry built from null, and the concrete hatch styles follow it from
			// index 1.
			HatchBox.Items.Add(new BrushHatch(null));
			// Steps through the HatchStyle enum by value from Horizontal to SolidDiamond, adding
			// one entry per value in enum order.
			for (HatchStyle i = HatchStyle.Horizontal; 
				i <= HatchStyle.SolidDiamond; 
				i++)
			{
				HatchBox.Items.Add(new BrushHatch(i));
			}
			this.HatchBox.PropertyName = "Hatch";
			// After these adds, index 0 is the null entry, 1 to 4 are the four LinearGradientMode
			// values with false, and 5 to 8 repeat them with true; for example, index 6 is
			// Vertical with true.
			GradientBox.Items.Add(new Gradient(null, false));
			GradientBox.Items.Add(new Gradient(LinearGradientMode.Horizontal, false));
			GradientBox.Items.Add(new Gradient(LinearGradientMode.Vertical, false));
			GradientBox.Items.Add(new Gradient(LinearGradientMode.ForwardDiagonal, false));
			GradientBox.Items.Add(new Gradient(LinearGradientMode.BackwardDiagonal, false));
			GradientBox.Items.Add(new Gradient(LinearGradientMode.Horizontal, true));
			GradientBox.Items.Add(new Gradient(LinearGradientMode.Vertical, true));
			GradientBox.Items.Add(new Gradient(LinearGradientMode.ForwardDiagonal, true));
			GradientBox.Items.Add(new Gradient(LinearGradientMode.BackwardDiagonal, true));
			this.GradientBox.PropertyName = "Gradient";
			// FillBackground writes the key FillColor, not FillBackground, and the designer starts
			// it out as White.
			FillBackground.PropertyName = "FillColor";
			FillForeground.PropertyName = "FillForeground";
            m_stylecontrols.Add(HatchBox);
            m_stylecontrols.Add(FillForeground);
            m_stylecontrols.Add(FillBackground);
            m_stylecontrols.Add(GradientBox);
            Evdavik.Basics.ResourceCulture.Handle(this);
		}
		#region ICultureChanged Members
		public void OnCultureChanged()
		{
			// The translator is fetched on every call, so the captions follow the culture that is
			// current when this runs.
			ILocalizeString T = Evdavik.Services._CentralServices.Translator(Central.Instance);
			this.labelColor.Text = T["Style.Color"];
			this.labelHash.Text = T["Style.Hash"];
			this.labelHashColor.Text = T["Style.HashColor"];
			this.labelBackgroundImage.Text = T["Style.BackgroundImage"];
			this.labelGradient.Text = T["Style.Gradient"];		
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
				if(components != null)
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
			this.labelBackgroundImage = new System.Windows.Forms.Label();
			this.FillBackground = new ColorPicker();
			this.labelHashColor = new System.Windows.Forms.Label();
			this.labelHash = new System.Windows.Forms.Label();
			this.labelColor = new System.Windows.Forms.Label();
			this.FillForeground = new ColorPicker();
			this.HatchBox = new PaintedListBox();
			this.GradientBox = new PaintedListBox();
			this.labelGradient = new System.Windows.Forms.Label();
			this.SuspendLayout();
			// 
			// labelBackgroundImage
			// 
			this.labelBackgroundImage.AutoSize = true;
			this.labelBackgroundImage.Location = new System.Drawing.Point(5, 101);
			this.labelBackgroundImage.Name = "labelBackgroundImage";
			this.labelBackgroundImage.Size = new System.Drawing.Size(78, 13);
			this.labelBackgroundImage.TabIndex = 17;
			this.labelBackgroundImage.Text = "Hintergrundbild";
			// 
			// FillBackground
			// 
			this.FillBackground.Color = System.Drawing.Color.White;
			this.FillBackground.Location = new System.Drawing.Point(107, 12);
			this.FillBackground.Name = "FillBackground";
			this.FillBackground.Size = new System.Drawing.Size(75, 22);
			this.FillBackground.TabIndex = 14;
			// 
			// labelHashColor
			// 
			this.labelHashColor.AutoSize = true;
			this.labelHashColor.Location = new System.Drawing.Point(5, 72);
			this.labelHashColor.Name = "labelHashColor";
			this.labelHashColor.Size = new System.Drawing.Size(77, 13);
			this.labelHashColor.TabIndex = 13;
			this.labelHashColor.Text = "SchraffurFarbe";
			// 
			// labelHash
			// 
			this.labelHash.AutoSize = true;
			this.labelHash.Location = new System.Drawing.Point(5, 40);
			this.labelHash.Name = "labelHash";
			this.labelHash.Size = new System.Drawing.Size(50, 13);
			this.labelHash.TabIndex = 12;
			this.labelHash.Text = "Schraffur";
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
			// FillForeground
			// 
			this.FillForeground.Location = new System.Drawing.Point(107, 67);
			this.FillForeground.Name = "FillForeground";
			this.FillForeground.Size = new System.Drawing.Size(75, 22);
			this.FillForeground.TabIndex = 18;
			// 
			// HatchBox
			// 
			this.HatchBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.HatchBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.HatchBox.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.HatchBox.Location = new System.Drawing.Point(61, 40);
			this.HatchBox.Name = "HatchBox";
			this.HatchBox.Size = new System.Drawing.Size(121, 21);
			this.HatchBox.TabIndex = 15;
			// 
			// GradientBox
			// 
			this.GradientBox.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
			this.GradientBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.GradientBox.FlatStyle = System.Windows.Forms.FlatStyle.Popup;
			this.GradientBox.Location = new System.Drawing.Point(61, 129);
			this.GradientBox.Name = "GradientBox";
			this.GradientBox.Size = new System.Drawing.Size(121, 21);
			this.GradientBox.TabIndex = 20;
			// 
			// labelGradient
			// 
			this.labelGradient.AutoSize = true;
			this.labelGradient.Location = new System.Drawing.Point(5, 129);
			this.labelGradient.Name = "labelGradient";
			this.labelGradient.Size = new System.Drawing.Size(47, 13);
			this.labelGradient.TabIndex = 19;
			this.labelGradient.Text = "Gradient";
			// 
			// EditFill
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.AutoScroll = true;
			this.Controls.Add(this.GradientBox);
			this.Controls.Add(this.labelGradient);
			this.Controls.Add(this.FillForeground);
			this.Controls.Add(this.labelBackgroundImage);
			this.Controls.Add(this.HatchBox);
			this.Controls.Add(this.FillBackground);
			this.Controls.Add(this.labelHashColor);
			this.Controls.Add(this.labelHash);
			this.Controls.Add(this.labelColor);
			this.Name = "EditFill";
			this.Size = new System.Drawing.Size(192, 164);
			this.ResumeLayout(false);
			this.PerformLayout();

        }
		#endregion
		#endregion

		private System.Windows.Forms.Label labelBackgroundImage;
		private PaintedListBox HatchBox;
		private ColorPicker FillBackground;
		private System.Windows.Forms.Label labelHashColor;
		private System.Windows.Forms.Label labelHash;
		private System.Windows.Forms.Label labelColor;
		private ColorPicker FillForeground;
		private PaintedListBox GradientBox;
		private System.Windows.Forms.Label labelGradient;
	}
}
