/*
 * Shows a navigation page of risks from one inventory, optionally limited to one category, with a
 * "new risk" button and a delete button beside each navigation button. Whenever the navigation
 * control creates or removes a button, a DeleteButton<int> holding that button's index is added to
 * or taken from the cell to its right. A delete click maps the index through RiskAt to a risk and
 * removes it from the inventory, but predefined risks are refused and their button disabled.
 * Inventar must be set before any click, since both the delete and the new-risk paths use it.
 */
using norlebex.uprofil;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.BaseCtrl;
using Evdavik.Nodes.forms;
using Evdavik.Sim;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using teldarel.data;
// using teldarel.odm;

namespace norlebex.Risiken
{
	public class FormRisikoKategorie : Evdavik.Nodes.forms.Navigator
	{
		public Risikokategorie Kategorie
		{
			get
			{
				return this.m_kategorie;
			}
			set
			{
				this.m_kategorie = value;
			}
		}
		public FormRisikoKategorie()
		{
			this.InitializeComponent();
			this.neu = new Button
			{
				Name = "Neu",
				TabIndex = 0,
				Text = "Neues Risiko",
				BackColor = BaseColors.ButtonBackgroundColor,
				ForeColor = BaseColors.ButtonForegroundColor,
				Dock = DockStyle.Fill,
				AutoSize = true,
				MinimumSize = new System.Drawing.Size(180, 18),
				MaximumSize = new System.Drawing.Size(280, 36),
				Margin = new Padding(7)
			};
			this.neu.Click += this.Neu_Click;
			// Height 0 with AutoSize lets row 2 take exactly the new button's height.
			this.TableLayoutPanel1.RowStyles[2].Height = 0f;
			this.TableLayoutPanel1.RowStyles[2].SizeType = SizeType.AutoSize;
			this.TableLayoutPanel1.Controls.Add(this.neu, 1, 2);
			// Two columns per button leave the column right of each navigation button free for its
			// delete button, which is why leftcolumn + 1 is used below.
			this.NavButtonControl1.ColumnsPerButton = 2;
			this.NavButtonControl1.Anchor = AnchorStyles.Top;
			this.NavButtonControl1.CreateButton += this.OnCreateButton;
			this.NavButtonControl1.DeleteButton += this.OnDeleteButton;
		}
		private void FormRisikoKategorie_Load(object sender, EventArgs e)
		{
			if (!base.DesignMode)
			{
				// The services are not available in the designer, so the built-in German text is
				// kept there.
				this.neu.Text = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)["risk.new"];
			}
		}
		protected void OnDeleteButtonCLick(object sender, EventArgs e)
		{
			// OnDelete returns false only for a predefined risk; a cancelled confirmation returns
			// true and keeps the button enabled.
			if (!this.OnDelete((sender as DeleteButton<int>).data))
			{
				(sender as DeleteButton<int>).Enabled = false;
			}
		}
		protected void OnCreateButton(NavButtonControl.ButtonArgs b)
		{
			DeleteButton<int> deleteButton = new DeleteButton<int>();
			deleteButton.data = b.buttonindex;
			deleteButton.Click += new EventHandler(this.OnDeleteButtonCLick);
			this.NavButtonControl1.TableLayoutPanel1.Controls.Add(deleteButton, b.leftcolumn + 1, b.toprow);
		}
		protected void OnDeleteButton(NavButtonControl.ButtonArgs b)
		{
			// Finds the delete button in the same cell OnCreateButton put it in, then detaches and
			// disposes it.
			DeleteButton<int> deleteButton = (DeleteButton<int>)this.NavButtonControl1.TableLayoutPanel1.GetControlFromPosition(b.leftcolumn + 1, b.toprow);
			this.NavButtonControl1.TableLayoutPanel1.Controls.Remove(deleteButton);
			deleteButton.Click -= new EventHandler(this.OnDeleteButtonCLick);
			deleteButton.Dispose();
		}
		private bool OnDelete(int n)
		{
			teldarel.data.Risiko risiko = this.RiskAt(n);
			if (risiko.Predefined)
			{
				return false;
			}
			// With confirmdelete on, any answer other than Yes cancels the deletion.
			if (GeneralOptions.CurrentInstance.confirmdelete && Evdavik.Services._CentralServices.LocaleConsole(Evdavik.Central.Instance).Question("JA.ConfirmDelete", ConsoleResult.Abort, ConsoleCategory.Ignore) != ConsoleResult.Yes)
			{
				return true;
			}
			this.m_inventar.Delete(risiko);
			return true;
		}
		/// <summary>The risk of the page's n-th button: the n-th of the inventory, or of the category when one is set.</summary>
		protected virtual teldarel.data.Risiko RiskAt(int n)
		{
			if (this.Kategorie == null)
			{
				return this.m_inventar.Risiken[n];
			}
			// Index n counts within the category's risks in enumeration order; if n is out of
			// range, the risk is null and the Predefined check throws.
			return this.m_inventar.RiskByKategorie(this.Kategorie.sign).Skip(n).FirstOrDefault<teldarel.data.Risiko>();
		}
		public string NeuText
		{
			get
			{
				return this.neu.Text;
			}
			set
			{
				this.neu.Text = value;
			}
		}
		protected virtual void Neu_Click(object sender, EventArgs e)
		{
			teldarel.data.Risiko risiko = new teldarel.data.Risiko();
			if (this.Kategorie != null)
			{
				risiko.catnr = this.Kategorie.sign;
			}
			if (this.Inventar != null)
			{
				// The id is generated before add, so the risk enters the inventory already
				// identified.
				risiko.id = this.Inventar.GenerateID();
			}
			this.Inventar.add(ref risiko);
			// The title is set after the risk has been added, then the risk is activated at 0.
			risiko.titel = Evdavik.Services._CentralServices.Translator(Evdavik.Central.Instance)["Risiko.unbenannt"];
			risiko.OnActivate(0);
		}
		public Risikoinventar Inventar
		{
			get
			{
				return this.m_inventar;
			}
			set
			{
				this.m_inventar = value;
			}
		}
		protected override void Dispose(bool disposing)
		{
			if (disposing && this.components != null)
			{
				this.components.Dispose();
			}
			base.Dispose(disposing);
		}
		private void InitializeComponent()
		{
			this.SuspendLayout();
			this.AutoScaleDimensions = new System.Drawing.SizeF(6f, 13f);
			this.AutoScaleMode = AutoScaleMode.Font;
			base.Name = "FormRisikoKategorie";
			this.Load += this.FormRisikoKategorie_Load;
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		private Button neu;
		private Risikoinventar m_inventar;
		private Risikokategorie m_kategorie;
		private System.ComponentModel.IContainer components;
	}
}
