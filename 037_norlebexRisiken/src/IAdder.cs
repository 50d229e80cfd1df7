/*
 * Contract for an accumulator of double values, set up from an AdderList.
 */
using Evdavik.Sim;
using System.CodeDom.Compiler;

namespace norlebex.Risiken
{
	public interface IAdder
	{
		void Add(double value);
		void Initialize(AdderList al);
	}
}
