using Evdavik.Sim;

namespace Evdavik.Aggr
{
	/// <summary>
	/// A step of the normalizer (interest expense, interest income, ...): an effect that gives
	/// its action for every stage except aborted runs.
	/// </summary>
	public abstract class NormalizerComponent : Effect
	{
		public abstract IAction CreateAction(ActionCreateParam param);

		public override IAction CreateStagedAction(ActionCreateParam param)
		{
			if (param.stage == StageID.aborted) return null;
			return CreateAction(param);
		}
	}
}
