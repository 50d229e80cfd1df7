/*
 * Wraps the fluctuation effect with no matrix and an empty name. Initialization is refused with
 * NotSupportedException when the action is CleanUp; every other action goes to the base.
 */
using Evdavik.Aggr;
using Evdavik.Fluctuation;
using Evdavik.Matrix;
using static Evdavik.Sim.Effect;

namespace norlebex.Sanierung.Kredite
{
	public class SaniSchwankungen : SchwankungsEffect
	{
		//------------------------------------------------------------

		public SaniSchwankungen(FluctuationSet ss, SaniSchwankungenDoc doc,
			FluctuationImpactEffect cs)
			: base(ss, doc, (SparseMatrix)null, string.Empty, cs)
			{} // ctor

		//------------------------------------------------------------

		public override void Initialize(Initializer ini)
		{
			// A CleanUp initialization throws instead of reaching the base.
			if (ini.action == IniAction.CleanUp)
				throw new System.NotSupportedException();

			base.Initialize(ini);
		} // Initialize
	} // SaniSchwankungen	
} // norlebex.Sanierung.Kredite
