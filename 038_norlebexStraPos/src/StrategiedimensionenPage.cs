/*
 * Options page where the user picks or types one optional dimension for each of two strategy
 * groups, "S" and "W", and writes that choice into a strategy inventory when the hosting form's
 * apply event fires. The constructor fills each combo box with its group's optional catalog
 * dimensions and shows the optional dimension already held in the inventory. OnApply compares each
 * box's text with the dimension remembered from that preload, removes it when the text changed,
 * then adds a catalog-based or free-text dimension. OnCultureChanged replaces the German
 * design-time captions with translated strings.
 */
using Evdavik;
using Evdavik.Basics;
using Evdavik.Documents;
using System.ComponentModel;
using System.Windows.Forms;

namespace norlebex.StraPos
{
	public class StrategiedimensionenPage : UserControl, ICultureChanged
	{
		private IContainer components;

		private GroupBox GroupBox4;

		private GroupBox GroupBox7;

		private Label Label20;

		private Label Label4;

		private ComboBox Stossrichtung;

		private ComboBox Wertschoepfung;

		private readonly Strategieinventar si;

		/// <summary>
		/// Optional dimension currently held in the inventory's "S" group, or null when there is
		/// none; OnApply compares it with the box text to detect a change.
		/// </summary>
		private StrategieDimension sr;

		/// <summary>
		/// Same role as sr, for the "W" group.
		/// </summary>
		private StrategieDimension wk;

		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}

		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.Label20 = new Label();
			this.Label4 = new Label();
			this.GroupBox7 = new GroupBox();
			this.Wertschoepfung = new ComboBox();
			this.GroupBox4 = new GroupBox();
			this.Stossrichtung = new ComboBox();
			this.GroupBox7.SuspendLayout();
			this.GroupBox4.SuspendLayout();
			base.SuspendLayout();
			this.Label20.Location = new System.Drawing.Point(16, 160);
			this.Label20.Name = "Label20";
			this.Label20.Size = new System.Drawing.Size(400, 16);
			this.Label20.TabIndex = 7;
			this.Label20.Text = "Zum Entfernen der optionalen Dimensionen löschen Sie bitte oben den Text ";
			this.Label4.Location = new System.Drawing.Point(16, 8);
			this.Label4.Name = "Label4";
			this.Label4.Size = new System.Drawing.Size(400, 16);
			this.Label4.TabIndex = 6;
			this.Label4.Text = "Zu folgenden Strategiegruppen können Sie je eine Dimension hinzufügen:";
			this.GroupBox7.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
			this.GroupBox7.Controls.Add(this.Wertschoepfung);
			this.GroupBox7.Location = new System.Drawing.Point(8, 88);
			this.GroupBox7.Name = "GroupBox7";
			this.GroupBox7.Size = new System.Drawing.Size(416, 56);
			this.GroupBox7.TabIndex = 5;
			this.GroupBox7.TabStop = false;
			this.GroupBox7.Text = "Wertschöpfungskette";
			this.Wertschoepfung.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
			this.Wertschoepfung.Location = new System.Drawing.Point(16, 24);
			this.Wertschoepfung.Name = "Wertschoepfung";
			this.Wertschoepfung.Size = new System.Drawing.Size(392, 21);
			this.Wertschoepfung.TabIndex = 1;
			this.GroupBox4.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
			this.GroupBox4.Controls.Add(this.Stossrichtung);
			this.GroupBox4.Location = new System.Drawing.Point(8, 32);
			this.GroupBox4.Name = "GroupBox4";
			this.GroupBox4.RightToLeft = RightToLeft.No;
			this.GroupBox4.Size = new System.Drawing.Size(416, 56);
			this.GroupBox4.TabIndex = 4;
			this.GroupBox4.TabStop = false;
			this.GroupBox4.Text = "Strategische Stossrichtung";
			this.Stossrichtung.Anchor = (AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right);
			this.Stossrichtung.Location = new System.Drawing.Point(16, 24);
			this.Stossrichtung.Name = "Stossrichtung";
			this.Stossrichtung.Size = new System.Drawing.Size(392, 21);
			this.Stossrichtung.TabIndex = 0;
			base.Controls.Add(this.Label20);
			base.Controls.Add(this.Label4);
			base.Controls.Add(this.GroupBox7);
			base.Controls.Add(this.GroupBox4);
			base.Name = "StrategiedimensionenPage";
			base.Size = new System.Drawing.Size(432, 192);
			this.GroupBox7.ResumeLayout(false);
			this.GroupBox4.ResumeLayout(false);
			base.ResumeLayout(false);
		}

		public StrategiedimensionenPage(IFormOptions form, Strategieinventar si, string katalog)
		{
			this.InitializeComponent();
			// OnApply is called on every apply event, and it ignores the bOK flag.
			form.ApplyClicked += new ApplyClickedHandler(this.OnApply);
			ResourceCulture.Handle(this);
			foreach (StrategieGruppe gruppe in Katalog.Strategien(katalog).katalog)
			{
				if (gruppe.sign == "S")
				{
					foreach (KatalogDimension dimension in gruppe.dimensionen)
					{
						if (dimension.opt)
						{
							this.Stossrichtung.Items.Add(dimension);
						}
					}
				}
				else if (gruppe.sign == "W")
				{
					foreach (KatalogDimension dimension in gruppe.dimensionen)
					{
						if (dimension.opt)
						{
							this.Wertschoepfung.Items.Add(dimension);
						}
					}
				}
			}
			this.si = si;
			if (si != null)
			{
				foreach (StrategieGroupInventar gruppeInventar in si.groups(Katalog.Strategien(katalog)))
				{
					if (gruppeInventar.name == "S")
					{
						foreach (KatalogDimension dimension in gruppeInventar.dimensionen)
						{
							// If the group holds several optional dimensions, the last one sets
							// both the box text and sr.
							if (dimension.opt)
							{
								this.Stossrichtung.Text = dimension._titel;
								this.sr = (StrategieDimension)dimension;
							}
						}
					}
					else if (gruppeInventar.name == "W")
					{
						foreach (KatalogDimension dimension in gruppeInventar.dimensionen)
						{
							if (dimension.opt)
							{
								this.Wertschoepfung.Text = dimension._titel;
								this.wk = (StrategieDimension)dimension;
							}
						}
					}
				}
			}
		}

		public void OnApply(bool bOK)
		{
			// Changed text, including a cleared box, deletes the old dimension, so an empty box
			// leaves the group with no optional dimension.
			if (this.sr != null && this.Stossrichtung.Text != this.sr._titel)
			{
				this.si.FindGroup("S").Delete(this.sr);
				this.sr = null;
			}
			KatalogDimension katalogDimension;
			if (this.sr == null && !string.IsNullOrEmpty(this.Stossrichtung.Text))
			{
				bool found = false;
				for (int i = 0; i < this.Stossrichtung.Items.Count; i++)
				{
					// Text equal to a catalog item's ToString becomes a new dimension built from
					// that catalog entry.
					if (this.Stossrichtung.Items[i].ToString() == this.Stossrichtung.Text)
					{
						StrategieGroupInventar strategieGroupInventar = this.si.FindGroup("S");
						katalogDimension = (KatalogDimension)this.Stossrichtung.Items[i];
						this.sr = new StrategieDimension(katalogDimension);
						strategieGroupInventar.Add(this.sr);
						found = true;
					}
				}
				if (!found)
				{
					// Text that matches no catalog item becomes a free-text dimension with sign
					// "Sx".
					this.sr = new StrategieDimension("Sx", this.Stossrichtung.Text);
					this.si.FindGroup("S").Add(this.sr);
				}
			}
			// The "W" group follows the same steps, with the sign "Wx" for free text.
			if (this.wk != null && this.Wertschoepfung.Text != this.wk._titel)
			{
				this.si.FindGroup("W").Delete(this.wk);
				this.wk = null;
			}
			if (this.wk == null && !string.IsNullOrEmpty(this.Wertschoepfung.Text))
			{
				bool found = false;
				for (int i = 0; i < this.Wertschoepfung.Items.Count; i++)
				{
					if (this.Wertschoepfung.Items[i].ToString() == this.Wertschoepfung.Text)
					{
						StrategieGroupInventar strategieGroupInventar2 = this.si.FindGroup("W");
						katalogDimension = (KatalogDimension)this.Wertschoepfung.Items[i];
						this.wk = new StrategieDimension(katalogDimension);
						strategieGroupInventar2.Add(this.wk);
						found = true;
					}
				}
				if (!found)
				{
					this.wk = new StrategieDimension("Wx", this.Wertschoepfung.Text);
					this.si.FindGroup("W").Add(this.wk);
				}
			}
		}

		public void OnCultureChanged()
		{
			// Captions are looked up by key in the central translator.
			ILocalizeString localizeString = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance);
			this.Text = localizeString["SPos.Page.Title"];
			this.Label20.Text = localizeString["SPos.Page.DeleteDimension"];
			this.Label4.Text = localizeString["SPos.Page.InsertDimension"];
			this.GroupBox7.Text = localizeString["SPos.Page.WKette"];
			this.GroupBox4.Text = localizeString["SPos.Page.Stossrichtung"];
		}
	}
}
