using System.Collections.Generic;
using System.Linq;
using Evdavik.TimeSeries;

namespace norlebex.Risikofaktor
{
	/// <summary>The formula code of the risk factors, as shown by the documenter.</summary>
	public static class RFCode
	{
		/// <summary>One line "variable = code" per formula variable of each factor's processes, factors in the given order.</summary>
		public static IEnumerable<string> CreateRFCode(Assortment faktoren, int maxPeriods)
		{
			foreach (var f in faktoren)
			{
				var fc = new FormulaCoder() { Def = f.Def, RFArg = new RFProcessArg(f.ID, f.TimeSeries.Parameter, f.TimeSeries.Chain, 0, maxPeriods) };
				foreach (RFProcess p in fc.RFArg.processes)
				{
					fc.Process = p;
					p.CreateFormula(fc);
				}
				foreach (var v in fc.Variables)
					yield return v.Key + " = " + v.Value;
			}
		}

		/// <summary>The factors in an order where each comes after the factors it depends on.</summary>
		public static IEnumerable<Evdavik.TimeSeries.Risikofaktor> OrderbyDependency(this IEnumerable<Evdavik.TimeSeries.Risikofaktor> rfs) => RFSimulationAllItems.OrderbyDependency(rfs);
	}
}
