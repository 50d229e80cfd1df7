using Evdavik.Destiny;
using Evdavik.Documents;
using Evdavik.Sim;

namespace Evdavik.Aggr
{
	/// <summary>Keys of the simulation context that frames and components share.</summary>
	public static partial class Ctx
	{
		public static readonly SimContextMember<IDocument> Document = "Document";
		public static readonly SimContextMember<SimSetup> Setup = "Setup";
		public static readonly SimContextMember<IPollSet> BufferContainer = "BufferContainer";
	}

}
