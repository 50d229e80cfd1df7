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

		/// <summary>
		/// The generated pieces the risk factors of a destiny add to a compiled period class: every
		/// formula variable of the risk-factor code ("variable = code" lines, see CreateRFCode)
		/// becomes a year/alternative/thread slot of the period class; no classes of their own
		/// (none without risk-factor code).
		/// </summary>
		public static IEnumerable<Evdavik.Compiler.GeneratedClass> DestinyClasses(Evdavik.Destiny.IDestinyDefinition destiny, Evdavik.Compiler.GeneratedClass jahab, string rfcode)
		{
			if (string.IsNullOrEmpty(rfcode)) return Enumerable.Empty<Evdavik.Compiler.GeneratedClass>();
			foreach (var v in rfcode.Split('\n').Select(l => l.Split('=')[0].Trim()).Where(v => v.Length > 0).Distinct())
				jahab.AddGenerator(new Evdavik.Sim.YearAlternativeThreadSpecificData<double>(v));
			return Enumerable.Empty<Evdavik.Compiler.GeneratedClass>();
		}

		/// <summary>The factors in an order where each comes after the factors it depends on.</summary>
		public static IEnumerable<Evdavik.TimeSeries.Risikofaktor> OrderbyDependency(this IEnumerable<Evdavik.TimeSeries.Risikofaktor> rfs) => RFSimulationAllItems.OrderbyDependency(rfs);
	}
}
