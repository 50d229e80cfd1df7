// using Evdavik.Storage;  (nothing used from it)
using System;
namespace Evdavik.Sim
{
	public struct ActionCreateParam
	{
		public int thread;
		public int period;
		public int alternative;
		public IDType<Stage> stage;
		public Competence CreateCompetence()
		{
			// Passes period, alternative and thread to Competence in that order; stage plays no
			// part in the result.
			return new Competence(period, alternative, thread);
		}
	}
	/// <summary>
	/// Only carries a list of actions. Every IAction member throws NotSupportedException, so
	/// callers must read actions rather than run the sequence as one action.
	/// </summary>
	public sealed class ActionSequence : IAction
	{
		public readonly System.Collections.Generic.IEnumerable<IAction> actions;
		public ActionSequence(System.Collections.Generic.IEnumerable<IAction> actions)
		{
			this.actions = actions;
		}
		ICompetence IAction.Competence
		{
			get
			{
				throw new NotSupportedException();
			}
		}
		void IAction.Action(ActionParameter param)
		{
			throw new NotSupportedException();
		}
		void IAction.Initialize(ActionParameter param)
		{
			throw new NotSupportedException();
		}
	}
}
