/*
 * Report node that, whenever a document is set, adds a tab strip overlay at the top left of its
 * form before base handling. The strip shows options but hides table and filter, and is bound to
 * one UserSettings object created on first use.
 */
namespace norlebex.uprofil
{
using System.Drawing;
using System.Windows.Forms;

using Evdavik;
using Evdavik.BaseCtrl;
using Evdavik.Nodes;
using static Evdavik.Central;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Commands;

	[Node("ReportviewerJA", "ReportviewerJA")]
	public class ReportNodeJA : ReportNode
	{
		private UserSettings m_user;

		protected void CreateOverlays()
		{
			if(m_user == null)
				m_user = new UserSettings();

			var s = new LocalTabStrip {
				Dock = DockStyle.None,
				Location = new Point(5, 5),
				BackColor = Color.White,
				AutoSize = true,
				OptionsVisible = true,
				Settings = m_user,
				TableVisible = false,
				FilterVisible = false
			};

			Form.AddOverlay(s, 0);
		}

		protected override void OnSetDocument()
		{
			CreateOverlays();
			base.OnSetDocument();
		}
	}
}
