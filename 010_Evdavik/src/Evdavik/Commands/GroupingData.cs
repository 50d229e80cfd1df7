/*
 * Pairs a display label, which ToString returns for list controls, with a content string carried
 * alongside it.
 */
using System;

namespace Evdavik.Commands
{
	public class GroupingData
	{
		protected readonly String m_label;
		readonly String m_content;

		public GroupingData(String label, String content)
		{
			m_label = label;
			m_content = content;
		}

		public override string ToString()
		{
			return m_label;
		}

		public string Content
		{
			get { return m_content; }
		}
	}
}
