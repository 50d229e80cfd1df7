/*
 * Edits the font part of a style with toggle buttons for bold, italic and underline, an alignment
 * box, a font name list, a text colour picker, a free-text size box and a content list. Styles are
 * read and written through a dictionary of StyleValue entries keyed by name. The child controls in
 * m_stylecontrols handle their own keys, and this class handles FontSize and LabelItem itself.
 * Change events from the children and from the size box are funnelled into one ValueModified
 * event.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;
using System.Drawing.Drawing2D;
using Evdavik.Styles;

namespace Evdavik.StyleEditor
{
	public class EditFont : UserControl, IStyleControl, ICultureChanged
	{
		/// <summary>
		/// Both dictionary methods visit these child editors in insertion order, and the
		/// constructor subscribes each one to OnValueModified.
		/// </summary>
		protected List<IStyleControl> m_stylecontrols;
		public EditFont()
			: base()
		{
			InitializeComponent();
			// The empty first item lets the user pick no size, and GetSelectedValue turns empty
			// text into a null FontSize.
			m_FontSize.Items.Insert(0, string.Empty);
			this.m_Bold.PropertyName = "Bold";
			this.m_Underline.PropertyName = "Underline";
			this.m_Italic.PropertyName = "Italic";
			this.colorPickerText.PropertyName = "TextColor";

			m_stylecontrols = new List<IStyleControl>(4);
			m_stylecontrols.Add(m_Bold);
			m_stylecontrols.Add(m_Underline);
			m_stylecontrols.Add(m_Italic);
			m_stylecontrols.Add(AlignBox);
			m_stylecontrols.Add(m_FontName);
            m_stylecontrols.Add(colorPickerText);
			foreach (IStyleControl ctrl in m_stylecontrols)
			{
				ctrl.ValueModified += new EventHandler(OnValueModified);
			}
            Evdavik.Basics.ResourceCulture.Handle(this);
		}
		#region ICultureChanged Members
		public void OnCultureChanged()
		{
			ILocalizeString T = Evdavik.Services._CentralServices.Translator(Central.Instance);
			this.m_Bold.Text = T["Style.Bold"];
			this.m_Italic.Text = T["Style.Italic"];
			this.m_Underline.Text = T["Style.Underline"];
			this.labelPosition.Text = T["Style.Position"];
			this.labelInhalt.Text = T["Style.Content"];
		}
		#endregion
		public void SaveFavourite(string name)
		{
			m_FontName.AddFavourite(name);
		}
		#region IStyleControl Members

		void IStyleControl.SetSelectedValue(IDictionary<string, StyleValue> values)
		{
			foreach (IStyleControl ctrl in m_stylecontrols)
			{
				ctrl.SetSelectedValue(values);
			}
			// A missing key and a null value both leave the size box empty.
			if (values.ContainsKey("FontSize"))
			{
				m_FontSize.Text = values["FontSize"].Value?.ToString();
			}
			else
			{
				m_FontSize.Text = string.Empty;
			}
            // Without a LabelItem key, the content box keeps its previous selection.
            if (values.ContainsKey("LabelItem"))
            {
                DataItemBox.SelectedItem = values["LabelItem"].Value;
            }
		}

		void IStyleControl.GetSelectedValue(IDictionary<string, StyleValue> values)
		{
			foreach (IStyleControl ctrl in m_stylecontrols)
			{
				ctrl.GetSelectedValue(values);
			}
			// The indexer needs FontSize to exist in the dictionary already, because only its
			// Value is set. Parsing uses the current culture, so under German settings "10,5"
			// gives 10.5. Text that does not parse leaves the previous value in place.
			if (!string.IsNullOrEmpty(m_FontSize.Text))
			{
				float v;
				if (float.TryParse(m_FontSize.Text, out v))
				{
					values["FontSize"].Value = v;
				}
			}
			else
			{
				values["FontSize"].Value = null;
			}
            // Index 0 and no selection (-1) both write nothing, so LabelItem keeps its old value
            // in those cases.
            if (this.DataItemBox.SelectedIndex > 0)
            {
                values["LabelItem"].Value = this.DataItemBox.SelectedItem;
            }
		}
		#endregion

		/// <summary>
		/// Der Style wurde modifiziert
		/// </summary>
		public event EventHandler ValueModified;

		/// <summary>
		/// Re-raises with the original sender, so listeners see which child changed.
		/// </summary>
		private void OnValueModified(object sender, EventArgs e)
		{
			if (ValueModified != null)
			{
				ValueModified(sender, e);
			}
		}

		/// <summary>
		/// Typing a size does not change the selected index, so pressing Enter is what announces
		/// it; marking the key handled stops further processing of it.
		/// </summary>
		private void m_FontSize_KeyPress(object sender, KeyPressEventArgs e)
		{
			if (e.KeyChar == '\r')
			{
				e.Handled = true;
				OnValueModified(this, EventArgs.Empty);
			}
		}

        #region Vom Komponenten-Designer generierter Code

        /// <summary>
		/// Erforderliche Designervariable.
		/// </summary>
		private System.ComponentModel.IContainer components;
		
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
            this.labelPosition = new System.Windows.Forms.Label();
            this.labelInhalt = new System.Windows.Forms.Label();
            this.DataItemBox = new System.Windows.Forms.ComboBox();
            this.m_FontName = new FontNameBox();
            this.m_FontSize = new System.Windows.Forms.ComboBox();
            this.m_Underline = new ThreeStateButton();
            this.m_Italic = new ThreeStateButton();
            this.m_Bold = new ThreeStateButton();
            this.AlignBox = new EditAlign();
            this.colorPickerText = new ColorPicker();
            this.SuspendLayout();
            // 
            // labelPosition
            // 
            this.labelPosition.AutoSize = true;
            this.labelPosition.Location = new System.Drawing.Point(3, 60);
            this.labelPosition.Name = "labelPosition";
            this.labelPosition.Size = new System.Drawing.Size(44, 13);
            this.labelPosition.TabIndex = 3;
            this.labelPosition.Text = "Position";
            // 
            // labelInhalt
            // 
            this.labelInhalt.AutoSize = true;
            this.labelInhalt.Location = new System.Drawing.Point(6, 122);
            this.labelInhalt.Name = "labelInhalt";
            this.labelInhalt.Size = new System.Drawing.Size(33, 13);
            this.labelInhalt.TabIndex = 4;
            this.labelInhalt.Text = "Inhalt";
            // 
            // DataItemBox
            // 
            this.DataItemBox.FormattingEnabled = true;
            this.DataItemBox.Location = new System.Drawing.Point(88, 116);
            this.DataItemBox.Name = "DataItemBox";
            this.DataItemBox.Size = new System.Drawing.Size(121, 21);
            this.DataItemBox.TabIndex = 5;
            // 
            // m_FontName
            // 
            this.m_FontName.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed;
            this.m_FontName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.m_FontName.DropDownWidth = 300;
            this.m_FontName.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.m_FontName.Location = new System.Drawing.Point(0, 29);
            this.m_FontName.MaxDropDownItems = 16;
            this.m_FontName.Name = "m_FontName";
            this.m_FontName.Size = new System.Drawing.Size(121, 24);
            this.m_FontName.TabIndex = 8;
            this.m_FontName.SelectedIndexChanged += new System.EventHandler(this.OnValueModified);
            // 
            // m_FontSize
            // 
            this.m_FontSize.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.m_FontSize.FormattingEnabled = true;
            this.m_FontSize.Items.AddRange(new object[] {
            "6",
            "8",
            "10",
            "12",
            "14",
            "16",
            "18",
            "20",
            "22"});
            this.m_FontSize.Location = new System.Drawing.Point(128, 29);
            this.m_FontSize.Name = "m_FontSize";
            this.m_FontSize.Size = new System.Drawing.Size(81, 24);
            this.m_FontSize.TabIndex = 9;
            this.m_FontSize.SelectedIndexChanged += new System.EventHandler(this.OnValueModified);
            this.m_FontSize.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.m_FontSize_KeyPress);
            // 
            // m_Underline
            // 
            this.m_Underline.Appearance = System.Windows.Forms.Appearance.Button;
            this.m_Underline.Location = new System.Drawing.Point(218, 80);
            this.m_Underline.Name = "m_Underline";
            this.m_Underline.Size = new System.Drawing.Size(91, 23);
            this.m_Underline.TabIndex = 11;
            this.m_Underline.Text = "Unterstrichen";
            this.m_Underline.ThreeState = true;
            this.m_Underline.UseVisualStyleBackColor = true;
            // 
            // m_Italic
            // 
            this.m_Italic.Appearance = System.Windows.Forms.Appearance.Button;
            this.m_Italic.Location = new System.Drawing.Point(218, 56);
            this.m_Italic.Name = "m_Italic";
            this.m_Italic.Size = new System.Drawing.Size(91, 23);
            this.m_Italic.TabIndex = 10;
            this.m_Italic.Text = "Kursiv";
            this.m_Italic.ThreeState = true;
            this.m_Italic.UseVisualStyleBackColor = true;
            // 
            // m_Bold
            // 
            this.m_Bold.Appearance = System.Windows.Forms.Appearance.Button;
            this.m_Bold.Location = new System.Drawing.Point(218, 32);
            this.m_Bold.Name = "m_Bold";
            this.m_Bold.Size = new System.Drawing.Size(91, 23);
            this.m_Bold.TabIndex = 6;
            this.m_Bold.Text = "Fett";
            this.m_Bold.ThreeState = true;
            this.m_Bold.UseVisualStyleBackColor = true;
            // 
            // AlignBox
            // 
            this.AlignBox.Horizontal = System.Drawing.StringAlignment.Near;
            this.AlignBox.Location = new System.Drawing.Point(90, 60);
            this.AlignBox.Name = "AlignBox";
            this.AlignBox.Size = new System.Drawing.Size(48, 48);
            this.AlignBox.TabIndex = 2;
            this.AlignBox.Vertical = System.Drawing.StringAlignment.Near;
            // 
            // colorPickerText
            // 
            this.colorPickerText.Location = new System.Drawing.Point(220, 112);
            this.colorPickerText.Name = "colorPickerText";
            this.colorPickerText.Size = new System.Drawing.Size(75, 23);
            this.colorPickerText.TabIndex = 12;
            // 
            // EditFont
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.colorPickerText);
            this.Controls.Add(this.m_Underline);
            this.Controls.Add(this.m_Italic);
            this.Controls.Add(this.m_FontSize);
            this.Controls.Add(this.m_FontName);
            this.Controls.Add(this.m_Bold);
            this.Controls.Add(this.DataItemBox);
            this.Controls.Add(this.labelInhalt);
            this.Controls.Add(this.labelPosition);
            this.Controls.Add(this.AlignBox);
            this.Name = "EditFont";
            this.Size = new System.Drawing.Size(344, 148);
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion
        #endregion


        private EditAlign AlignBox;
		private System.Windows.Forms.Label labelPosition;
		private System.Windows.Forms.Label labelInhalt;
		private ThreeStateButton m_Bold;
		private FontNameBox m_FontName;
		private ComboBox m_FontSize;
        private ThreeStateButton m_Italic;
        private ThreeStateButton m_Underline;
        public ComboBox DataItemBox;
        private ColorPicker colorPickerText;
    }
}
