/*
 * Group member that carries a credit's phases and exposes them to evaluation under the context key
 * "kr", overwriting any earlier entry there.
 */
using static Evdavik.Aggr.BuendelManager;
using teldarel.data;
using Evdavik.Aggr;
using System.Collections.Generic;

namespace norlebex.KreditSpiegel
{
	public class KreditGroupMember : InstrumentGroupMember
	{
		public readonly Kreditphasen kredit;

		public KreditGroupMember(Kreditphasen kredit, IMixMember member, string label, bool disabled = false)
			: base(member, label, disabled)
		{
			this.kredit = kredit;
		}

		public override void InitializeContext(Dictionary<string, object> context)
		{
			context["kr"] = kredit;
		}
	}
}
