/*
 * Declares the contracts that drive a simulation run. Alternative frames create results and
 * effects per alternative period and map original periods to simulation periods. Effect ranks give
 * ordered levels, stages can be queried, thread creators build per-thread parameters, loops,
 * alternatives and action providers, and histories give a past value per period.
 */
using System.Collections.Generic;
using static Evdavik.Central;
using Evdavik.Compiler;
using Evdavik.Properties;
// using Evdavik.Value.Distributions;  (nothing used from it)
using Evdavik.Destiny;
// using Evdavik.Algebra.EqSystem;  (nothing used from it)

namespace Evdavik.Sim
{
	#region AlternativeFrame
	public interface IAlternativeFrame
	{
		bool CreateResults(SimulationContext context, AlternativePeriod ini);
		void CreateEffects(SimulationContext context, AlternativePeriod ini);
		void OrgPeriodsToSimPeriods(SimulationContext context, Alternative a, ProviderTemplate SimTemplate);
	}
	#endregion

	#region EffectRank
	/// <summary>
	/// The values leave gaps, such as Processing3 at 400 and Normalize at 700, so further levels
	/// can sit between ranks without renumbering.
	/// </summary>
	public enum EffectRank : ushort
	{
		VeryFirst = 0,
		Initial = 100,
		Processing1 = 200,
		Processing2 = 300,
		Processing3 = 400,
		Normalize = 700,
		Results = 800,
		Final = 900,
		VeryLatest = 1000,
	}
	#endregion

	#region IReadonlyStageManager
	public interface IReadonlyStageManager
	{
		bool HasStage(IDType<Stage> key);
		System.Collections.Generic.IReadOnlyCollection<IDType<Stage>> Stages { get; }
	}
	#endregion

	#region IThreadCreator
	public interface IThreadCreator
	{
		ActionParameter CreateSimParam(int thread, Effect.Initializer ini);
		ThreadLoop CreateLoop(int threadnr, ActionParameter ap, ThreadTemplate templ);
		ThreadAlternative CreateAlternative(ActionCreateParam param);
		IEnumerable<IActionProvider> GetProvider(ActionCreateParam param);
		int NumAlternatives();
		/// <summary>
		/// The period count is asked for each alternative, so alternatives may differ in length.
		/// </summary>
		int NumPeriods(int alternative);
	}
	#endregion

	#region IHistory
	public interface IHistory
	{
		string name { get; }
		double GetHistoricValue(int period, ActionParameter param);
		void InitializeFromTemplate(IReadonlyTemplate template);
	}
	#endregion
}
