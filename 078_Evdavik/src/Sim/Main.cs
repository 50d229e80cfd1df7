/*
 * Declares named requests and the callback type for effect initializers.
 */
using Evdavik.Destiny;

namespace Evdavik.Sim
{
	#region tools
	public interface IRequest
	{
		string Name { get; }
	}

    public delegate void InitializerHandler(Effect.Initializer sender);
    #endregion
}
