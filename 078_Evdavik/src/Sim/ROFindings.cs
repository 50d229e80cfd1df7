/*
 * Read-only simulation findings: result and likeliness lists with period, alternative and loop
 * limits, and named requests with their competence.
 */
using Evdavik.Collections;
using Evdavik.Compiler;

namespace Evdavik.Sim
{
	#region ROFindings
	public interface IROFindings
	{
		IROResultList<Result> Result { get; }
		IROResultList<Likeliness> Likeliness { get; }

		int MaxPeriods { get; }
		int MaxAlternatives { get; }
		int Loops { get; }
	}
	#endregion

	#region IRequestInitializer
	public interface IRequestInitializer
	{
		System.Collections.Generic.IEnumerable<IRequest> Requests { get; }
		ICompetence Competence { get; }

		IRequest this[string name] { get; }
	}
	#endregion
}
