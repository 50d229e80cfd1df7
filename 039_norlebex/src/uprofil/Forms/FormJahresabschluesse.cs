/*
 * A navigator page for the list of year-end closings held in Data. A Neu button in row 2 appends a
 * newly created record. The navigation button control gets a delete button beside each entry it
 * creates. Each delete button carries its entry's index, and clicking it deletes that entry unless
 * it is the only one or the user declines the confirmation. Data must be set before any button is
 * clicked, because the handlers use it directly.
 */
using System;
using Evdavik;
using Evdavik.Nodes.forms;
using Evdavik.Aggr;
using teldarel.MJPlanung;
using System.Windows.Forms;
using Evdavik.BaseCtrl;

namespace norlebex.uprofil.Forms
{
	public class FormJahresabschluesse : Evdavik.Nodes.forms.Navigator
	{
		private static FormJahresabschluesse m_finstance;

		Button neu;

		public teldarel.data.Jahresabschluesse Data { get; set; }

		public static FormJahresabschluesse GetInstance
		{
			get { return m_finstance ?? (m_finstance = new FormJahresabschluesse()); }
		}

		public string NeuText
		{
			get { return neu.Text; }
			set { neu.Text = value; }
		}

		protected FormJahresabschluesse()
		{
			neu = new Button()
			{
				Name = "Neu",
				TabIndex = 0,
				Text = Evdavik.Services._CentralServices.Translator(Central.Instance)["JA.Ist.Neu"],
				BackColor = BaseColors.ButtonBackgroundColor,
				ForeColor = BaseColors.ButtonForegroundColor,
				Dock = DockStyle.Fill,
				AutoSize = true,
				MinimumSize = new System.Drawing.Size(180, 18),
				MaximumSize = new System.Drawing.Size(280, 36),
				Margin = new System.Windows.Forms.Padding(7)
			};
			TableLayoutPanel1.RowStyles[2].Height = 0;
			TableLayoutPanel1.RowStyles[2].SizeType = SizeType.AutoSize;

			TableLayoutPanel1.Controls.Add(neu, 1, 2);

			// Two columns per navigation button leave the column at leftcolumn + 1 free for the
			// matching delete button placed in OnCreateButton.
			NavButtonControl1.ColumnsPerButton = 2;
			NavButtonControl1.CreateButton += new NavButtonControl.CreateButtonEventHandler(OnCreateButton);
			NavButtonControl1.DeleteButton += new NavButtonControl.DeleteButtonEventHandler(OnDeleteButton);

			neu.Click += new EventHandler(Neu_Click);
		}

		private void Neu_Click(object sender, EventArgs e)
		{
			Data.Add(Data.CreateJahresabschluss());
		}

		protected void OnCreateButton(NavButtonControl.ButtonArgs b)
		{
			DeleteButton<int> db = new DeleteButton<int>();
			db.data = b.buttonindex;
			db.Click += new EventHandler(OnDeleteButtonCLick);
			NavButtonControl1.TableLayoutPanel1.Controls.Add(db, b.leftcolumn + 1, b.toprow);
		}

		private void OnDelete(int n)
		{
			// The last remaining entry cannot be deleted, and the user gets a warning instead.
			// Confirmation is asked only when the confirmdelete option is on, and any answer but
			// Yes aborts the deletion.
			if (Data.Length > 1)
			{
				if (GeneralOptions.CurrentInstance.confirmdelete && Central.Instance.Get(Sole.LocaleConsole).Question("JA.ConfirmDelete", ConsoleResult.Yes | ConsoleResult.No, ConsoleCategory.Question) != ConsoleResult.Yes) return;

				Data.Delete(Data[n]);
			}
			else
				Evdavik.Services._CentralServices.LocaleConsole(Central.Instance).Prompt("JA.DontDelete", ConsoleCategory.Warning);
		}
		protected void OnDeleteButton(NavButtonControl.ButtonArgs b)
		{
			// The delete button is looked up in the same cell where OnCreateButton placed it. It
			// is then removed, unhooked and disposed, so it no longer calls OnDelete.
			DeleteButton<int> db = (DeleteButton<int>)NavButtonControl1.TableLayoutPanel1.GetControlFromPosition(b.leftcolumn + 1, b.toprow);
			NavButtonControl1.TableLayoutPanel1.Controls.Remove(db);
			db.Click -= new EventHandler(OnDeleteButtonCLick);
			db.Dispose();
		}

		protected void OnDeleteButtonCLick(object sender, EventArgs e)
		{
			OnDelete(((DeleteButton<int>)sender).data);
		}
	}
}
