/*
 * Wraps another console and passes logs, questions and status messages straight through, but holds
 * prompts back in a list. PushToInner later delivers all collected prompts to the inner console as
 * one error prompt joined by newlines. It does nothing when no prompt was collected.
 */
using System.Collections.Generic;
namespace Evdavik
{
	public class CollectPromptConsole : IConsole
	{
		readonly List<string> m_lines;
		readonly IConsole m_inner;
		public CollectPromptConsole(IConsole inner)
		{
			this.m_lines = new List<string>();
			this.m_inner = inner;
		}
		public  bool IsEmpty
		{
			get { return m_lines.Count == 0; }
		}
		public  IEnumerable<string> Lines
		{
			get { return m_lines; }
		}
		#region IConsole Members
		
		public virtual void Log(string message, ConsoleCategory category)
		{
			this.m_inner.Log(message, category);
		}

		public virtual void Prompt(string message, ConsoleCategory category)
		{
			// Prompts are only buffered here and reach the inner console through PushToInner.
			m_lines.Add(message);
		}

		public ConsoleResult Question(string message, ConsoleResult possibleResults, ConsoleCategory category)
		{
			return m_inner.Question(message, possibleResults, category);
		}

		public virtual void Status(StatusMessage message)
		{
			m_inner.Status(message);
		}

		#endregion
		public void PushToInner()
		{
			if (!IsEmpty)
				m_inner.Prompt(string.Join("\n",Lines), ConsoleCategory.Error);
		}
	}
}
