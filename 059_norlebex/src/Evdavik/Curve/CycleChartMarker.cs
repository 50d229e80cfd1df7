/*
 * During a drag, the marker stores the x location of the phase at its index. Each mouse x is
 * shifted by that stored value before it is written back to the property.
 */
using System;

namespace Evdavik.Curve
{
	public class CycleChartMarker : ChartMarker
	{
		protected readonly SinusControl m_sinus = null;
		private float m_startn = default(float);

		public CycleChartMarker(SinusControl control)
		{
			m_sinus	= control;
		}

		public override void Start(GPoint mouseLocation)
		{
			base.Start(mouseLocation);
			m_startn = m_sinus.PhaseToLocation(Index).X;
		}

		public override void Move(GPoint mouseLocation)
		{
			base.Move(mouseLocation);
			mouseLocation.X -= m_startn;
			LocationToProperty(Index,mouseLocation);
		}
	}
}
