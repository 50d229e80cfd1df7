/*
 * Stacks its child EPFrage controls in a column, and passes the same Geschaeftsfelder and
 * Erfolgspotential objects to each child through SetData and GetData.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using Evdavik.BaseCtrl;

namespace norlebex.GFAnalyse.Forms
{
	public class Perspektive : BaseControl
	{
		private System.Windows.Forms.TreeNode proceednode;
		private System.ComponentModel.IContainer components;
		#region 
		public Perspektive()
		{
			InitializeComponent();
			BaseControl.DisableDemo (this);
		}
		#endregion
		#region 
		public void GetData (Geschaeftsfelder sgf, Erfolgspotential ep)
		{
			// Every child control must be an EPFrage, since the foreach casts each one.
			foreach (EPFrage o in base.Controls)
				o.GetData(sgf, ep);
		}
		#endregion
		#region 
		public void SetData (Geschaeftsfelder SGF, Erfolgspotential ep)
		{
			int iTop = 0;
			foreach (EPFrage o in base.Controls)
			{
				o.Top = iTop;
				o.SetData (SGF, ep);
				// The next child starts at this one's bottom edge, so heights 40 and 30 give tops
				// 0 and 40.
				iTop = o.Bottom;
			}
		}
		#endregion
		#region 
		protected override void Dispose (bool disposing)
		{
			if (disposing && (components != null))
				components.Dispose ();

			base.Dispose (disposing);
		}
		#endregion
		#region 
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Name = "Perspektive";
			this.Size = new System.Drawing.Size(132, 112);
		}
		#endregion
	}
}
