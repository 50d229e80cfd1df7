using teldarel.data;

namespace Evdavik.Aggr
{
	/// <summary>Something that takes part only in some scenario mixes.</summary>
	public interface IMixable
	{
		Mix Mixe { get; set; }
	}

	public static class MixExtension
	{
		/// <summary>True when the mix flag of the given alternative index (0..30) is set.</summary>
		public static bool IsIndexInMix(this IMixable m, int index) => index >= 0 && index < 31 && ((int)m.Mixe & (1 << index)) != 0;
	}

}
