/*
 * Declares simulation actions, which expose a competence and run or initialize against an action
 * parameter, and providers that create staged actions.
 */
using Evdavik.Compiler;
using Evdavik.Properties;

namespace Evdavik.Sim
{
	#region IActionProvider
	public interface IActionProvider
	{
		IAction CreateStagedAction(ActionCreateParam param);
	}
	#endregion

	#region IAction
	public interface IAction
	{
		ICompetence Competence { get; }
		void Action(ActionParameter param);
        void Initialize(ActionParameter param);
	}
	#endregion
}
