namespace StratNav.Forms
{
	using Evdavik.BasicApp;
	using Evdavik.Infrastructure.Attributes;
	using System;
	using System.ComponentModel;
	using System.Diagnostics;
	using System.Drawing;
	using System.Windows.Forms;

	public class MainLogo1 : UserControl, IMainLogoControl
	{

		// UserControl überschreibt den Löschvorgang zum Bereinigen der Komponentenliste.
		protected override void Dispose(bool disposing)
		{
			if (disposing) HomeImageChanged -= OnHomeImageChanged;
			if (disposing && components != null) components.Dispose(); base.Dispose(disposing);
		}

		public MainLogo1(string username, Control[] extensioncontrols)
		{
			InitializeComponent();
			PictureBox1.Image = HomeImage;
			ClientSize = PictureBox1.Size;
			HomeImageChanged += OnHomeImageChanged;
			Copyright.Text = "Produkt Version " + Application.ProductVersion;
			Lizenznehmer.Text = username ?? string.Empty;
			if (extensioncontrols != null)
			{
				foreach (Control f in extensioncontrols)
				{
					f.Location = new Point(0, Height);
					Height += f.Height;
					Controls.Add(f);
				}
			}
		}

		[ExternalSwitch("Logo-Image", ExplicitFullName = "teldarel.kmu.MainLogo1.HomeImage")]
		public static Image HomeImage
		{
			get
			{
				return m_HomeImage;
			}

			set
			{
				m_HomeImage = value;
				HomeImageChanged?.Invoke();
			}
		}

		[ExternalSwitch("About-Type", ExplicitFullName = "teldarel.kmu.MainLogo1.MainLogoAboutType")]
		public static AboutType MainLogoAboutType
		{
			get
			{
				return m_AboutType;
			}

			set
			{
				m_AboutType = value;
				AboutTypeChanged?.Invoke();
			}
		}

		public enum AboutType
		{
			None,
			RIKO,
			VC
		}

		public delegate void AboutTypeChangedEventHandler();

		public delegate void HomeImageChangedEventHandler();

		public static event AboutTypeChangedEventHandler AboutTypeChanged;

		public static event HomeImageChangedEventHandler HomeImageChanged;

		protected void OnHomeImageChanged()
		{
			int extraHeight = ClientSize.Height - PictureBox1.Height;
			PictureBox1.Image = HomeImage;
			ClientSize = new Size(PictureBox1.Width, PictureBox1.Height + extraHeight);
		}

		public void SetTheme(Color backgroundColor, Color textColor, string textFontName, bool splashLogoCentered)
		{
			BackColor = backgroundColor;
			Lizenznehmer.ForeColor = textColor;
			Lizenznehmer.Font = new Font(textFontName, Lizenznehmer.Font.Size, Lizenznehmer.Font.Style);
			Copyright.ForeColor = textColor;
			Copyright.Font = new Font(textFontName, Copyright.Font.Size, Copyright.Font.Style);
			Label1.ForeColor = textColor;
			Label1.Font = new Font(textFontName, Label1.Font.Size, Label1.Font.Style);
			Label4.ForeColor = textColor;
			Label4.Font = new Font(textFontName, Label4.Font.Size, Label4.Font.Style);
			Label5.ForeColor = textColor;
			Label5.Font = new Font(textFontName, Label5.Font.Size, Label5.Font.Style);
			Point logostartpos = splashLogoCentered ? new Point((int)Math.Round(Width / 2d - PictureBox1.Size.Width / 2d), 96) : new Point(232, 96);
			PictureBox1.Location = logostartpos;
		}

		internal Label Copyright;
		internal PictureBox PictureBox1;
		internal Label Lizenznehmer;
		internal Label Label1;
		internal Label Label4;
		internal Label Label5;
		internal TableLayoutPanel TableLayoutPanel1;
		private IContainer components;
		private static AboutType m_AboutType;
		private static Image m_HomeImage;

		// Hinweis: Die folgende Prozedur ist für den Windows-Formulardesigner erforderlich
		// Das Bearbeiten ist mit dem Windows-Formular-Designer möglich.  
		// Verwenden Sie nicht den Code-Editor zum Bearbeiten des Codes.
		[DebuggerStepThrough()]
		private void InitializeComponent()
		{
			Copyright = new Label();
			PictureBox1 = new PictureBox();
			Lizenznehmer = new Label();
			Label1 = new Label();
			Label4 = new Label();
			Label5 = new Label();
			TableLayoutPanel1 = new TableLayoutPanel();
			((System.ComponentModel.ISupportInitialize)PictureBox1).BeginInit();
			TableLayoutPanel1.SuspendLayout();
			SuspendLayout();
			// 
			// Copyright
			// 
			Copyright.AutoSize = true;
			Copyright.BackColor = Color.White;
			Copyright.Font = new Font("Arial", 8.0f);
			Copyright.ForeColor = SystemColors.ControlText;
			Copyright.ImeMode = ImeMode.NoControl;
			Copyright.Location = new Point(3, 10);
			Copyright.Margin = new Padding(3, 10, 3, 10);
			Copyright.Name = "Copyright";
			Copyright.Size = new Size(0, 14);
			Copyright.TabIndex = 1;
			Copyright.TextAlign = ContentAlignment.MiddleLeft;
			// 
			// PictureBox1
			// 
			PictureBox1.BackColor = Color.Transparent;
			PictureBox1.ImeMode = ImeMode.NoControl;
			PictureBox1.Location = new Point(0, 0);
			PictureBox1.Name = "PictureBox1";
			PictureBox1.Size = new Size(417, 325);
			PictureBox1.SizeMode = PictureBoxSizeMode.AutoSize;
			PictureBox1.TabIndex = 3;
			PictureBox1.TabStop = false;
			// 
			// Lizenznehmer
			// 
			Lizenznehmer.AutoSize = true;
			Lizenznehmer.BackColor = Color.White;
			Lizenznehmer.Font = new Font("Arial", 8.0f);
			Lizenznehmer.ForeColor = SystemColors.ControlText;
			Lizenznehmer.ImeMode = ImeMode.NoControl;
			Lizenznehmer.Location = new Point(240, 192);
			Lizenznehmer.Name = "Lizenznehmer";
			Lizenznehmer.Size = new Size(0, 14);
			Lizenznehmer.TabIndex = 5;
			// 
			// Label1
			// 
			Label1.AutoSize = true;
			Label1.BackColor = Color.Transparent;
			Label1.Font = new Font("Arial", 7.0f);
			Label1.ImeMode = ImeMode.NoControl;
			Label1.Location = new Point(10, 188);
			Label1.Name = "Label1";
			Label1.Size = new Size(135, 13);
			Label1.TabIndex = 6;
			Label1.Text = "This product is licensed for:";
			Label1.TextAlign = ContentAlignment.MiddleLeft;
			// 
			// Label4
			// 
			Label4.AutoSize = true;
			Label4.BackColor = Color.Transparent;
			Label4.Font = new Font("Arial", 7.0f);
			Label4.ImeMode = ImeMode.NoControl;
			Label4.Location = new Point(10, 297);
			Label4.Name = "Label4";
			Label4.Size = new Size(366, 13);
			Label4.TabIndex = 9;
			Label4.Text = "All rights reserved. This Software is protected by international copyright laws.";
			Label4.TextAlign = ContentAlignment.MiddleLeft;
			// 
			// Label5
			// 
			Label5.AutoSize = true;
			Label5.BackColor = Color.FromArgb(131, 129, 178);
			Label5.Font = new Font("Verdana", 10.0f, FontStyle.Bold | FontStyle.Italic);
			Label5.ForeColor = Color.WhiteSmoke;
			Label5.ImeMode = ImeMode.NoControl;
			Label5.Location = new Point(143, 67);
			Label5.Name = "Label5";
			Label5.Size = new Size(133, 17);
			Label5.TabIndex = 10;
			Label5.Text = "Risiko-Kompass";
			// 
			// TableLayoutPanel1
			// 
			TableLayoutPanel1.AutoSize = true;
			TableLayoutPanel1.AutoSizeMode = AutoSizeMode.GrowAndShrink;
			TableLayoutPanel1.ColumnCount = 1;
			TableLayoutPanel1.ColumnStyles.Add(new ColumnStyle());
			TableLayoutPanel1.Controls.Add(Copyright, 0, 2);
			TableLayoutPanel1.Location = new Point(10, 217);
			TableLayoutPanel1.Name = "TableLayoutPanel1";
			TableLayoutPanel1.RowCount = 2;
			TableLayoutPanel1.RowStyles.Add(new RowStyle());
			TableLayoutPanel1.RowStyles.Add(new RowStyle());
			TableLayoutPanel1.RowStyles.Add(new RowStyle());
			TableLayoutPanel1.Size = new Size(6, 34);
			TableLayoutPanel1.TabIndex = 11;
			// 
			// MainLogo1
			// 
			this.BackColor = Color.White;
			this.Controls.Add(TableLayoutPanel1);
			this.Controls.Add(Label5);
			this.Controls.Add(Label4);
			this.Controls.Add(Label1);
			this.Controls.Add(Lizenznehmer);
			this.Controls.Add(PictureBox1);
			this.Name = "MainLogo1";
			this.Size = new Size(418, 328);
			((System.ComponentModel.ISupportInitialize)PictureBox1).EndInit();
			TableLayoutPanel1.ResumeLayout(false);
			TableLayoutPanel1.PerformLayout();
			ResumeLayout(false);
			PerformLayout();

		}

	}

}
