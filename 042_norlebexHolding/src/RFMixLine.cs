/*
 * One row of the mix grid: a label and one radio button per affiliate id, in the order of those
 * ids. Buttons whose affiliate has an option with an rfid join m_radio; the others stay hidden but
 * keep their place, so m_boxes[i] always matches affiliate i. After SetData binds a reference, a
 * click writes the chosen RFRef into that reference's source. For layout, column 0 is the label
 * and columns 1 to n are the buttons.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Windows.Forms;

using Evdavik.BaseCtrl;

using teldarel;

namespace norlebex.Holding
{
	public partial class RFMixLine : UserControl, IFormAlign
	{
		protected readonly List<RadioButton>	m_boxes;
		protected readonly RadioCollection<RFRef>	m_radio;
		
		protected readonly int[]			m_affiliateids;
		
		protected RFReference				m_reference;
		
		public RFMixLine(int[] affiliateids,RFRef[] options)
		{
			//
			// The InitializeComponent() call is required for Windows Forms designer support.
			//
			InitializeComponent();
			
			m_affiliateids			=	affiliateids;
			
			m_boxes					=	new List<RadioButton>();
			m_radio					=	new RadioCollection<RFRef>();
			for(int i=0;i<m_affiliateids.Length;i++)
			{
				var	radio		=	new RadioButton();
				radio.Location	=	new System.Drawing.Point(302, 0);
				radio.Name		=	"check"+i.ToString();
				radio.Size		=	new System.Drawing.Size(18, 24);
				radio.TabIndex	=	37+i;
				// SingleOrDefault throws if two options share the same affiliate.
				var rf			=	options.SingleOrDefault(x=>x.affiliate==affiliateids[i]);
				radio.Visible	=	rf.rfid!=null;
				m_boxes.Add(radio);
				if(rf.rfid!=null)	m_radio.add(radio,rf);
			}
			Controls.AddRange(m_boxes.ToArray());
			SetStyle(ControlStyles.SupportsTransparentBackColor,true);
			BackColor				=	System.Drawing.Color.Transparent;
			m_radio.clicked			+=	new RadioCollection<RFRef>.clickedEventHandler(m_radio_clicked);
		}
		
		void m_radio_clicked()
		{
			// Clicks before SetData has bound a reference change nothing.
			if(m_reference!=null)
				m_reference.source	=	m_radio.check;
		}
		
		/// <summary>
		/// Implementiert Interface IFormAlign.
		/// </summary>
		public void GetFormAlign(FormAlignLayout pfl)
		{
			// Label column needs the measured text width plus one, rounded: 120.4 becomes 121.4,
			// then 121.
			pfl[0].InnerMinimum(
				(int)Math.Round(
					(double)(pfl.g.MeasureString(LabelControl.Text,LabelControl.Font).Width+1)));
			for(int i=1;i<=m_affiliateids.Length;i++)
			{
				pfl[i].InnerMinimum(30);
			}
		}
		
		/// <summary>
		/// Implementiert Interface IFormAlign.
		/// </summary>
		public void SetFormAlign(FormAlignLayout pfl)
		{
			LabelControl.Left	=	pfl[0].InnerLeft;
			LabelControl.Width	=	pfl[0].InnerWidth;
			for(int i=1;i<=m_affiliateids.Length;i++)
			{
				// Column i holds button i-1, shifted 8 pixels into its column.
				m_boxes[i-1].Left	=	pfl[i].InnerLeft+8;
			}
			// The row's width reaches one pixel past the right edge of the last column.
			Width				=	pfl.LastColumn.AbsoluteRight+1;
		}
		
		public void SetData(RFReference reference)
		{
			m_reference	=	reference;
			// The selection shows the source the reference already holds.
			m_radio.check	=	reference.GetSource();
		}
		
		public Control ToControl()
		{
			return this;
		}
		
		public string Label
		{
			set{LabelControl.Text	=	value;}
			get{return LabelControl.Text;}
		}
	}
}
