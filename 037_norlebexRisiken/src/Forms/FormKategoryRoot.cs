/*
 * Navigator form for one risk folder, with a folder edit control in the top row and a delete
 * button to the right of each navigation button. A delete click reads the stored index as a row
 * and looks up the navigation button in column 0 of that row. After an optional confirmation, it
 * raises DeleteFolder or DeleteRisiko, depending on the node behind that button. The form itself
 * changes no data. UpdateButtons recolours the navigation buttons by node kind after the base
 * class has rebuilt them.
 */
using Evdavik;
using Evdavik.BaseCtrl;
using static Evdavik.Central;
using Evdavik.Nodes.forms;
using Evdavik.Services;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Evdavik.Infrastructure;
using Evdavik.Aggr;
using teldarel.data;
using norlebex.uprofil;

namespace norlebex.Risiken.Forms
{
	public class FormKategoryRoot : Navigator
	{
		/// <summary>
		/// Created in the constructor. The owning node wires up its buttons and name box.
		/// </summary>
		public FolderEditControl EditControl = null;

		public delegate void DeleteFolderHandler(FormKategoryRoot sender,RiskFolder folder);
		public event DeleteFolderHandler DeleteFolder;


		public delegate void DeleteRisikoHandler(object sender, Risiko risiko);
		public event DeleteRisikoHandler DeleteRisiko;
		

		/// <summary>
		/// bIsRoot makes the name box read-only, so the root folder cannot be renamed from this
		/// form.
		/// </summary>
		public FormKategoryRoot(bool bIsRoot)
		{
			EditControl = new FolderEditControl();
			EditControl.BoxName.ReadOnly = bIsRoot;

			// AutoSize on row 0 lets the edit control placed there keep its own height.
			TableLayoutPanel1.RowStyles[0].SizeType = SizeType.AutoSize;
			TableLayoutPanel1.Controls.Add(EditControl, 1, 0);

			// Two columns per button: the navigation button, and one column to its right the
			// delete button that OnCreateButton adds.
			NavButtonControl1.ColumnsPerButton = 2;
			NavButtonControl1.Anchor = AnchorStyles.Top;

			NavButtonControl1.CreateButton += OnCreateButton;
			NavButtonControl1.DeleteButton += OnDeleteButton;
		}

		protected void OnDeleteButtonCLick(object sender, EventArgs e)
		{
			OnDelete((sender as DeleteButton<int>).data);
		}
		protected void OnCreateButton(NavButtonControl.ButtonArgs b)
		{
			Button ctrl = new DeleteButton<int>();
			(ctrl as DeleteButton<int>).data = b.buttonindex;
			ctrl.Click += OnDeleteButtonCLick;
			NavButtonControl1.TableLayoutPanel1.Controls.Add(ctrl, b.leftcolumn + 1, b.toprow);
		}
		protected void OnDeleteButton(NavButtonControl.ButtonArgs b)
		{
			// Finds the delete button at the same position OnCreateButton used, and detaches the
			// click handler before disposing it.
			Button ctrl = (DeleteButton<int>)NavButtonControl1.TableLayoutPanel1.GetControlFromPosition(b.leftcolumn + 1, b.toprow);
			NavButtonControl1.TableLayoutPanel1.Controls.Remove(ctrl);
			ctrl.Click -= OnDeleteButtonCLick;
			ctrl.Dispose();
		}

		private void OnDelete(int n)
		{
			FlatButton<TreeNode> button = NavButtonControl1.TableLayoutPanel1.GetControlFromPosition(0, n) as FlatButton<TreeNode>;
			if (button != null)
			{
				IConsole c = null;
				// With confirmation off, c stays null, so both checks below skip the question and
				// the event is raised directly.
				if (GeneralOptions.CurrentInstance.confirmdelete)
					c = Evdavik.Services._CentralServices.LocaleConsole(Central.Instance);

				RiskFolderNode fn = button.data as RiskFolderNode;
				if (fn != null)
				{
					if (c != null && c.Question("DeletRiskFolder", ConsoleResult.no | ConsoleResult.yes, ConsoleCategory.delete) != ConsoleResult.yes)
						return;

					// Only the event is raised; the subscriber does the actual deletion.
					if(DeleteFolder!=null)
					{
						DeleteFolder(this, fn.Folder);	
					}
					return;
				}
				IRisikoChild rc = button.data as IRisikoChild;
				if (rc != null)
				{
					if (c != null && c.Question("DeletRisk", ConsoleResult.no | ConsoleResult.yes, ConsoleCategory.delete) != ConsoleResult.yes)
						return;

					if (DeleteRisiko != null)
					{
						DeleteRisiko(this,rc.Risiko);
					}
					return;
				}
			}
		}
	
		public override void UpdateButtons(TreeNodeCollection node)
		{
			base.UpdateButtons(node);

			foreach(Control c in NavButtonControl1.TableLayoutPanel1.Controls)
			{
				FlatButton<TreeNode> fb = c as FlatButton<TreeNode>;
				if(fb != null)
				{
					// Folders are tinted khaki so they stand apart from risk buttons.
					if(fb.data is RiskFolderNode)
						c.BackColor = Color.Khaki;
					if (fb.data is IRisikoChild)
						c.BackColor = BaseColors.ButtonBackgroundColor;
				}
			}
		}
	}
}
