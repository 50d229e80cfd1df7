/*
 * Holds a style value together with locked, hidden and inherited flags packed into one StyleFlag
 * field, with each property setting or clearing its own bit.
 */
using System.Diagnostics;
namespace Evdavik.Styles
{
	[DebuggerDisplay("StyleValue {Value}")]
	public sealed class StyleValue
	{
		StyleFlag m_flags;
		public bool locked
		{
			get { return (m_flags & StyleFlag.locked) != 0; }
			set
			{
				if (value)
					m_flags |= StyleFlag.locked;
				else
					m_flags &= ~StyleFlag.locked;
			}
		}
		public bool hidden
		{
			get { return (m_flags & StyleFlag.hidden) != 0; }
			set
			{
				if (value)
					m_flags |= StyleFlag.hidden;
				else
					m_flags &= ~StyleFlag.hidden;
			}
		}
		public bool inherited
		{
			get { return (m_flags & StyleFlag.inherited) != 0; }
			set
			{
				if (value)
					m_flags |= StyleFlag.inherited;
				else
					m_flags &= ~StyleFlag.inherited;
			}
		}
		public object Value { get; set; }
		public StyleValue Clone()
		{
			// Makes a shallow copy: the flags are copied, but Value refers to the same object, so
			// changing a mutable value such as an image affects both.
			return (StyleValue)this.MemberwiseClone();
		}
	}
}
