/*
 * Forward history drop-down: entry n steps forward n+1 places, and the button steps once when
 * CanForward allows.
 */
namespace HistNav
{
	public class ForwardDropDownList : DropDownList
	{
		protected override void Select(int n)
		{
			m_target.Step(n+1);
		}
		protected override string [] GetItems()
		{
			return m_target.FullForwardList();
		}
		protected override void ButtonClick()
		{
			if (m_target.CanForward) 
			{
				m_target.Step(1);
			}
		}
	}
}
