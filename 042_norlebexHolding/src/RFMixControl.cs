/*
 * Fills the scrolling Box with one title line naming the alternatives, then a separator per group
 * and one RFMixLine per group member, each bound to its risk-factor reference. It then aligns all
 * lines into shared columns. SetData must run before DoLayout gives useful columns, because
 * DoLayout reads NumAlternatives.
 */
using System.Windows.Forms;
using Evdavik.BaseCtrl;
using System.Drawing;

namespace norlebex.Holding
{
	public partial class RFMixControl : UserControl
	{
		int NumAlternatives {get;set;}
		
		public RFMixControl()
		{
			//
			// The InitializeComponent() call is required for Windows Forms designer support.
			//
			InitializeComponent();
		}
		
		protected void OnModified(teldarel.MJPlanung.MixLine line)
		{
			line.GetData(line.Instrument);
		}
		
		public void DoLayout()
		{
			var g	=	CreateGraphics();
			var pfl	=	new FormAlignLayout(g);
			// Touches the column at index NumAlternatives before aligning; label plus one column
			// per alternative.
			_ = pfl[NumAlternatives];
			pfl.FormAlign(this);
			g.Dispose();
		}
		
		public void SetData(RFMixGroup[] groups,string[] alternatives,int[] ids,RFReferences risikofaktoren)
		{
			Box.Clear();
			NumAlternatives = alternatives.Length;
			var mixtl		=	new RFMixTitleLine(alternatives);
			Box.AddLine(mixtl,mixtl.Height);
			for(int i=0;i<groups.Length;i++)
			{
				RFMixGroup	g	=	groups[i];
				Box.AddSeparator(g.groupname);
				for(int j=0;j<g.members.Length;j++)
				{
					var	rfml			=	new RFMixLine(ids,g.members[j].options);
					rfml.Label			=	g.members[j].label;
					// User-defined members are marked by a dark gray row.
					if(g.members[j].userdefined)	rfml.BackColor = Color.DarkGray;
					rfml.SetData	(risikofaktoren.GetSource(g.members[j].target));
					Box.AddLine(rfml,rfml.Height);
				}
			}
			DoLayout();
		}
	}
}
