/*
 * Shows one strategy group as a panel: a title taken from the catalog group and one link label per
 * dimension in the group's inventory. The public InitPanel binds the panel to an inventory and a
 * catalog entry and subscribes to the inventory's RiskInsert and RiskDelete events. Those events,
 * and each dimension's Rename, call the parameterless InitPanel, which disposes and rebuilds every
 * child control except the add button. Clicking a dimension raises DimensionSelect, and clicking
 * the title raises GroupSelect. The add button and the per-row delete buttons change the inventory
 * directly.
 */
using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Services;
using System;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using Color = System.Drawing.Color;

namespace norlebex.StraPos
{
	public class DimensionPanel : Panel
	{
		public delegate void DimensionSelectEventHandler(StrategieDimension str, int firstpage);

		public delegate void GroupSelectEventHandler(StrategieGroupInventar str, int firstpage);

		private System.ComponentModel.IContainer components;
		private Button NeueDimension;
		private Button RemoveButton;
		protected Label title;
		/// <summary>
		/// The inventory this panel's handlers are attached to. Dispose detaches them, and so does
		/// binding to a different inventory.
		/// </summary>
		private StrategieGroupInventar inventar;
		private StrategieGruppe katalog;
		/// <summary>
		/// Set from adddimension on each rebuild; when true, Add widens the rows and the panel to
		/// fit long names.
		/// </summary>
		protected bool extendable;
		protected bool linktitle;
		protected bool adddimension;
		/// <summary>
		/// Rows added since the last rebuild; Add uses it to place the next row 20 pixels lower.
		/// </summary>
		private int count;

		/// <summary>
		/// This panel always passes 0 as firstpage.
		/// </summary>
		public event DimensionSelectEventHandler DimensionSelect;

		public event GroupSelectEventHandler GroupSelect;

		public DimensionPanel()
		{
			InitializeComponent();
			count = 0;
		}

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			// Detaching from the inventory and from its dimensions keeps their event lists from
			// still pointing at a disposed panel.
			if (disposing && inventar != null)
			{
				inventar.RiskInsert -= InsertRisk;
				inventar.RiskDelete -= DeleteRisk;
				foreach (StrategieDimension dimension in inventar.dimensionen)
					dimension.Rename -= RenameRisk;
			}
			base.Dispose(disposing);
		}

		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(DimensionPanel));
			NeueDimension = new Button();
			RemoveButton = new Button();
			SuspendLayout();
			NeueDimension.BackColor = Color.Transparent;
			NeueDimension.CausesValidation = false;
			NeueDimension.Image = (Image)resources.GetObject("NeueDimension.Image");
			NeueDimension.Location = new Point(144, 0);
			NeueDimension.Name = "NeueDimension";
			NeueDimension.Size = new Size(18, 18);
			NeueDimension.TabIndex = 1;
			NeueDimension.UseVisualStyleBackColor = false;
			NeueDimension.Click += NeueDimension_Click;
			RemoveButton.CausesValidation = false;
			RemoveButton.Image = (Image)resources.GetObject("RemoveButton.Image");
			RemoveButton.Location = new Point(266, 8);
			RemoveButton.Name = "RemoveButton";
			RemoveButton.Size = new Size(20, 20);
			RemoveButton.TabIndex = 0;
			RemoveButton.Text = "Button1";
			RemoveButton.Visible = false;
			RemoveButton.Click += OnDeleteClick;
			Controls.Add(NeueDimension);
			ForeColor = Color.White;
			ResumeLayout(false);
		}

		/// <summary>
		/// Uses title.Bottom, so it runs from the rebuild after the title exists. Row n sits at
		/// title.Bottom + 10 + 20n: with the title bottom at 25, the third row (count 2) is at
		/// y=75. The panel grows to at least that row's bottom plus 10. The dimension is stored
		/// both as the link data and as the delete button's Tag, and the click handlers read it
		/// back from there.
		/// </summary>
		public void Add(StrategieDimension str)
		{
			LinkLabel labTitle = new LinkLabel
			{
				Text = str.bezeichnung(),
				TextAlign = ContentAlignment.TopLeft,
				Location = new Point(10, title.Bottom + 10 + count * 20),
				Size = new Size(Width - 20, 14),
				BackColor = Color.Transparent,
				LinkColor = Color.FromArgb(0, 25, 64)
			};
			labTitle.Links.Add(0, labTitle.Text.Length, str);
			labTitle.LinkBehavior = LinkBehavior.NeverUnderline;
			if (labTitle.Bottom + 10 > Height)
			{
				Height = labTitle.Bottom + 10;
			}
			if (extendable)
			{
				Graphics graphics = labTitle.CreateGraphics();
				SizeF sizeF = graphics.MeasureString(labTitle.Text, labTitle.Font);
				// Here the label and the panel only ever grow, keeping 8 pixels of slack after the
				// text and 28 pixels right of the label.
				if (sizeF.Width + 8f > (float)labTitle.Width)
				{
					labTitle.Width = (int)Math.Round(sizeF.Width + 8f);
					Width = labTitle.Right + 28;
				}
				graphics.Dispose();
			}
			count++;
			if (adddimension)
			{
				Button button = new Button
				{
					Image = RemoveButton.Image,
					ImageAlign = RemoveButton.ImageAlign,
					Size = new Size(20, 20),
					BackColor = Color.Transparent,
					Top = labTitle.Top,
					Left = NeueDimension.Left,
					Tag = str
				};
				button.Click += OnDeleteClick;
				Controls.Add(button);
			}
			Controls.Add(labTitle);
			labTitle.LinkClicked += OnDimensionSelect;
		}

		protected void DeleteRisk(StrategieDimension s)
		{
			InitPanel();
		}

		public void InitPanel(StrategieGroupInventar data, StrategieGruppe cat, bool linktitle, bool adddimension)
		{
			katalog = cat;
			// Handlers move only when the inventory changes, so calling again with the same
			// inventory does not subscribe twice.
			if (inventar != data)
			{
				if (inventar != null)
				{
					inventar.RiskInsert -= InsertRisk;
					inventar.RiskDelete -= DeleteRisk;
				}
				inventar = data;
				inventar.RiskInsert += InsertRisk;
				inventar.RiskDelete += DeleteRisk;
			}
			this.linktitle = linktitle;
			this.adddimension = adddimension;
			InitPanel();
		}

		protected void InitPanel()
		{
			SuspendLayout();
			// Children are copied out before Controls.Clear so they can be disposed afterwards;
			// the add button is kept and added back.
			Control[] oldControls = Enumerable.OfType<Control>(Controls).Where(c => c != NeueDimension).ToArray();
			Font oldTitleFont = title?.Font;
			Controls.Clear();
			foreach (Control oldControl in oldControls)
			{
				oldControl.Dispose();
			}
			// Each rebuild creates a new title font, so the previous one is disposed along with
			// its label.
			oldTitleFont?.Dispose();
			Controls.Add(NeueDimension);
			count = 0;
			if (!linktitle)
			{
				title = new Label();
			}
			else
			{
				title = new LinkLabel();
				((LinkLabel)title).LinkBehavior = LinkBehavior.NeverUnderline;
				((LinkLabel)title).LinkClicked += OnTitleSelect;
				((LinkLabel)title).LinkColor = Color.FromArgb(0, 25, 64);
			}
			title.TextAlign = ContentAlignment.MiddleLeft;
			title.Location = new Point(10, 5);
			title.Size = new Size(Width, 20);
			title.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right;
			title.BackColor = Color.Transparent;
			title.Font = new Font("Arial", 12f);
			title.ForeColor = BaseColors.Foreground;
			title.Text = katalog.bezeichnung;
			Controls.Add(title);
			NeueDimension.Visible = adddimension;
			extendable = adddimension;
			foreach (StrategieDimension dimension in inventar.dimensionen)
			{
				Add(dimension);
				// Removing the handler before adding it keeps exactly one Rename handler per
				// dimension across repeated rebuilds.
				dimension.Rename -= RenameRisk;
				dimension.Rename += RenameRisk;
			}
			ResumeLayout();
		}

		protected void InsertRisk(StrategieDimension s)
		{
			InitPanel();
		}

		private void NeueDimension_Click(object sender, EventArgs e)
		{
			StrategieDimension strategieDimension = new StrategieDimension(katalog.sign, "");
			inventar.Add(strategieDimension);
			// The new dimension starts with an empty name and is opened at page 0 as soon as it
			// has been added to the inventory.
			DimensionSelect?.Invoke(strategieDimension, 0);
		}

		protected void OnDeleteClick(object sender, EventArgs e)
		{
			StrategieDimension strategieDimension = (StrategieDimension)((Button)sender).Tag;
			// The dimension is deleted only after a Yes answer to a translated question that
			// includes its name.
			if (_CentralServices.Console(Central.Instance).Question(string.Format(_CentralServices.Translator(Central.Instance)["SPos.DimensionDelete"], strategieDimension.bezeichnung()), ConsoleResult.Yes | ConsoleResult.No, ConsoleCategory.Question) == ConsoleResult.Yes)
			{
				inventar.Delete(strategieDimension);
			}
		}

		public void OnDimensionSelect(object sender, LinkLabelLinkClickedEventArgs e)
		{
			DimensionSelectEventHandler dimensionSelect = DimensionSelect;
			if (dimensionSelect != null)
			{
				StrategieDimension str = (StrategieDimension)e.Link.LinkData;
				dimensionSelect(str, 0);
			}
		}

		protected override void OnLayout(LayoutEventArgs e)
		{
			base.OnLayout(e);
			NeueDimension.Visible = adddimension;
			// Every button, both the add button and each row's delete button, is pinned to the
			// right edge of the client area.
			foreach (Button item in Enumerable.OfType<Button>(Controls))
			{
				item.Left = DisplayRectangle.Width - NeueDimension.Width;
			}
		}

		protected override void OnPaintBackground(PaintEventArgs pevent)
		{
			base.OnPaintBackground(pevent);
			// The start and end colors are the same, so the gradient fills with a single solid
			// color.
			using (System.Drawing.Drawing2D.LinearGradientBrush linearGradientBrush = new System.Drawing.Drawing2D.LinearGradientBrush(new PointF(0f, 0f), new PointF(0f, Height), BaseColors.LighterBackground, BaseColors.LighterBackground))
			{
				pevent.Graphics.FillRectangle(linearGradientBrush, pevent.ClipRectangle);
			}
			// Subtracting 1 keeps the one-pixel border inside the panel's bounds.
			Rectangle r = new Rectangle(0, 0, Width - 1, Height - 1);
			using (Pen pen = new Pen(BaseColors.LightestBackground))
			{
				pevent.Graphics.DrawRectangle(pen, r);
			}
		}

		public void OnTitleSelect(object sender, LinkLabelLinkClickedEventArgs e)
		{
			GroupSelect?.Invoke(inventar, 0);
		}

		protected void RenameRisk()
		{
			InitPanel();
		}
	}
}
