/*
 * A singleton navigator page that places a JahrCompareControl, filling its cell with a 7-pixel
 * margin, in the first row of the inherited table layout, and hands any document given to
 * SetDocument to that control.
 */
using System;
using System.Windows.Forms;
using Evdavik.Documents;
using Evdavik.Nodes.forms;


namespace norlebex.uprofil
{
	public class FormJACompare : Navigator
	{
		public DateTime jahr1;
		public DateTime jahr2;

		JahrCompareControl js;

		private static FormJACompare m_instance;

		public static FormJACompare GetInstance
		{
			get { return m_instance ?? (m_instance = new FormJACompare()); }
		}

		protected FormJACompare()
		{
			TableLayoutPanel1.RowStyles[0].SizeType = SizeType.AutoSize;

			js = new JahrCompareControl();
			js.Dock = DockStyle.Fill;
			js.Margin = new Padding(7);

			TableLayoutPanel1.Controls.Add(js, 1, 0);
		}

		public void SetDocument(IDocument doc)
		{
			js.SetDocument(doc);
		}
	}
}
