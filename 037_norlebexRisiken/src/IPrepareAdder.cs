/*
 * Contract for preparing adders: registers with a PrepareAdderList, writes a dump, lists modified
 * positions and creates an IAdder per thread index.
 */
using Evdavik.Sim;
using System.Collections.Generic;
using System.CodeDom.Compiler;

namespace norlebex.Risiken
{
	public interface IPrepareAdder
	{
		void OnRegisterAdder(PrepareAdderList al);
		void Dump(IndentedTextWriter writer);
        IEnumerable<string> ModifiedPositions();
        IAdder CreateAdder(int thread);
	}
}
