/*
 * A singleton navigator page that shows a JahrStichtagControl in the auto-sized first row of its
 * table layout. Setting the write-only Jahresabschluss property passes the record straight to that
 * control, which then holds it.
 */
using System.Windows.Forms;
using Evdavik.Aggr;
using Evdavik.Nodes.forms;
using Evdavik.BaseCtrl;
using Evdavik.Properties;

namespace norlebex.uprofil
{
	public class NaviJahresabschluss : Navigator
	{
		JahrStichtagControl js;

		private static NaviJahresabschluss m_instance;

		public static NaviJahresabschluss GetInstance
		{
			get { return m_instance ?? (m_instance = new NaviJahresabschluss()); }
		}

		protected NaviJahresabschluss()
		{
			TableLayoutPanel1.RowStyles[0].SizeType = SizeType.AutoSize;

			js = new JahrStichtagControl();
			js.Dock = DockStyle.Fill;
			js.Margin = new Padding(7);

			TableLayoutPanel1.Controls.Add(js, 1, 0);
		}

		public teldarel.data.Jahresabschluss Jahresabschluss
		{
			set
			{
				if (js != null)
					js.Jahresabschluss = value;
			}
		}

		private void InitializeComponent()
		{
			this.SuspendLayout();
			// 
			// NaviJahresabschluss
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.Name = "Jahresabschluss";
			this.Size = new System.Drawing.Size(134, 89);
			this.ResumeLayout(false);
			this.PerformLayout();
		}
	}
}
