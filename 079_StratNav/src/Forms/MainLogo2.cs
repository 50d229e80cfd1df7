/*
 * Shows a logo panel with the shared home image, product name, version and licensee name. Optional
 * extension controls are stacked below it, and the panel grows to fit them. The image is taken
 * from MainLogo1 and refreshed through its HomeImageChanged event, which Dispose unsubscribes from
 * again. SetTheme recolours the labels, swaps their font family and places the image.
 */
using System;
using System.Windows.Forms;
using System.Drawing;

namespace StratNav.Forms
{
	/// <summary>
	///    Summary description for MainLogo2.
	/// </summary>
	public class MainLogo2 : UserControl, Evdavik.BasicApp.IMainLogoControl
	{
		private System.ComponentModel.IContainer components;
		internal Label Copyright;
		internal Label Lizenznehmer;
		internal PictureBox PictureBox1;
		internal Label Productname1;

		public MainLogo2 (string username, Control[] extensioncontrols)
		{
			InitializeComponent ();

			// Reading the image once and then following HomeImageChanged keeps this logo showing
			// the same picture as MainLogo1 after later changes.
			PictureBox1.Image = MainLogo1.HomeImage;
			MainLogo1.HomeImageChanged += OnHomeImageChanged;

			this.Text = NavBase.Program.AppName;
			Copyright.Text = "Produkt Version " + Application.ProductVersion;
			Productname1.Text = NavBase.Program.AppName;
			// A null username gives an empty label rather than a null Text.
			Lizenznehmer.Text = (username??string.Empty);

			// Each control is placed at the current bottom edge, which then moves down by its
			// height; for example, at height 328 a 40-pixel control goes to y 328, the height
			// becomes 368 and the next control starts there.
			if (extensioncontrols != null)
				foreach (Control c in extensioncontrols) {
					c.Location = new Point (0, this.Height);
					this.Height += c.Height;

					this.Controls.Add (c);
				}
		}

		protected void OnHomeImageChanged ()
		{
			PictureBox1.Image = MainLogo1.HomeImage;
		}

		#region IMainLogoControl

		public void SetTheme (
			Color backgroundColor,
			Color textColor,
			String textFontName,
			bool splashLogoCentered)
		{
			this.BackColor = backgroundColor;

			Lizenznehmer.ForeColor = textColor;
			// A new Font keeps the label's size and style and changes only the family name.
			Lizenznehmer.Font = new Font (
				textFontName,
				Lizenznehmer.Font.Size,
				Lizenznehmer.Font.Style);

			Copyright.ForeColor = textColor;
			Copyright.Font = new Font (
				textFontName,
				Copyright.Font.Size,
				Copyright.Font.Style);

			Productname1.ForeColor = textColor;
			Productname1.Font = new Font (
				textFontName,
				Productname1.Font.Size,
				Productname1.Font.Style);

			// When centered, x is half the panel width minus half the image width, rounded; for
			// example, a width of 418 and an image 214 wide give 209 − 107 = 102, with y fixed at
			// 16. The width is read at call time, so a later resize does not re-centre the image.
			PictureBox1.Location = splashLogoCentered
				? new Point ((int)(Math.Round ((double)this.Width / 2 - PictureBox1.Size.Width / 2d)), 16)
				: new Point (16, 16);
		}

		#endregion

		#region Designer Methods

		protected override void Dispose (bool disposing)
		{
			if (disposing && components != null) {
				components.Dispose ();
			}
			// Removing the handler when disposing stops HomeImageChanged from reaching this
			// disposed control and from keeping a reference to it.
			if (disposing)
				MainLogo1.HomeImageChanged -= OnHomeImageChanged;
			base.Dispose (disposing);
		}

		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent ()
		{
			this.Copyright = new Label ();
			this.Lizenznehmer = new Label ();
			this.Productname1 = new Label ();
			this.PictureBox1 = new PictureBox ();
			((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).BeginInit ();
			this.SuspendLayout ();
			//
			// Copyright
			//
			this.Copyright.BackColor = Color.Transparent;
			this.Copyright.ForeColor = Color.DarkBlue;
			this.Copyright.Location = new Point (20, 256);
			this.Copyright.Name = "Copyright";
			this.Copyright.Size = new Size (196, 36);
			this.Copyright.TabIndex = 1;
			//
			// Lizenznehmer
			//
			this.Lizenznehmer.BackColor = Color.Transparent;
			this.Lizenznehmer.ForeColor = Color.DarkBlue;
			this.Lizenznehmer.Location = new Point (240, 192);
			this.Lizenznehmer.Name = "Lizenznehmer";
			this.Lizenznehmer.Size = new Size (172, 16);
			this.Lizenznehmer.TabIndex = 5;
			this.Lizenznehmer.TextAlign = ContentAlignment.MiddleRight;
			//
			// Productname1
			//
			this.Productname1.BackColor = Color.Transparent;
			this.Productname1.Font = new Font ("Microsoft Sans Serif", 14F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
			this.Productname1.Location = new Point (32, 136);
			this.Productname1.Name = "Productname1";
			this.Productname1.Size = new Size (348, 60);
			this.Productname1.TabIndex = 6;
			this.Productname1.Text = "VC";
			//
			// PictureBox1
			//
			this.PictureBox1.Location = new Point (36, 24);
			this.PictureBox1.Name = "PictureBox1";
			this.PictureBox1.Size = new Size (214, 48);
			// With AutoSize, the box takes the size of the image, so the centering in SetTheme
			// uses the image's width, not the 214 set here.
			this.PictureBox1.SizeMode = PictureBoxSizeMode.AutoSize;
			this.PictureBox1.TabIndex = 7;
			this.PictureBox1.TabStop = false;
			//
			// MainLogo2
			//
			this.BackColor = Color.LightSteelBlue;
			this.Controls.Add (this.PictureBox1);
			this.Controls.Add (this.Productname1);
			this.Controls.Add (this.Lizenznehmer);
			this.Controls.Add (this.Copyright);
			this.Name = "MainLogo2";
			this.Size = new Size (418, 328);
			((System.ComponentModel.ISupportInitialize)(this.PictureBox1)).EndInit ();
			this.ResumeLayout (false);
			this.PerformLayout ();
		}

	#endregion
	}
}
