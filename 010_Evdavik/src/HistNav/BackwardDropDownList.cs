/*
 * Backward history drop-down: picking entry n steps back n+1 places, so entry 0 equals one button
 * press.
 */
namespace HistNav
{
	public class BackwardDropDownList : DropDownList
	{
		protected override void Select(int n)
		{
			m_target.Step(-n-1);
		}
		protected override string[] GetItems()
		{
			return m_target.FullBackwardList();
		}
		protected override void ButtonClick()
		{
			if (m_target.CanBackward) 
			{
				m_target.Step(-1);
			}
		}
	}
}
