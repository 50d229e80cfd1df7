/*
 * Read-only, enumerable result list indexed by key, by result name, or by name, period and
 * alternative.
 */
using Evdavik.Collections;
using System.Collections.Generic;

namespace Evdavik.Sim
{
	#region IROResultList
	public interface IROResultList<T> : IEnumerable<T>
	{
		T this[string key] { get; }
		T this[ResultName name] { get; }
		T this[string name, int period, int alternative] { get; }
	}
	#endregion
}
