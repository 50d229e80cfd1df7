/*
 * Assigns each result name a column position in buffer rows. AddVariable appends the name and
 * returns its new index, and a name already present throws, so positions stay unique and stable.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Evdavik.DropZone
{
	internal class BufRowDefinition : IBufRowDefinition
	{
		protected readonly List<IResultName> m_variables;

		public BufRowDefinition()
		{
			m_variables = new List<IResultName>();
		}

		public int VariableCount => m_variables.Count;

		public IResultName this[int index] => m_variables[index];

		public int AddVariable(IResultName name)
		{
			if (m_variables.Contains(name)) throw new ArgumentException("Bufsection already in Definition");

			m_variables.Add(name);
			return m_variables.Count - 1;
		}
	}
}
