using System.Collections.Generic;
using System.Linq;
using System.Text;
using Evdavik.Documents;

namespace Evdavik.Aggr
{
	/// <summary>Something that can be put into an alternative (mix) of a bundle.</summary>
	public interface IMixMember
	{
		string MixMemberName { get; }
	}

	/// <summary>
	/// Builds the instrument bundles (one per alternative) of a document and the lines the bundle
	/// editor shows (groups of instruments, each member ticked per alternative via its mix flags).
	/// </summary>
	public abstract class BuendelManager
	{
		/// <summary>One editor line: an instrument and its caption.</summary>
		public class InstrumentGroupMember
		{
			public InstrumentGroupMember(IMixMember member, string label, bool disabled = false)
			{
				this.member = member; this.label = label; this.disabled = disabled;
			}

			public readonly IMixMember member;
			public readonly string label;
			public readonly bool disabled;

			/// <summary>Puts what the member needs into the editor context (default: nothing).</summary>
			public virtual void InitializeContext(Dictionary<string, object> context) { }

			public override string ToString() => label;
		}

		/// <summary>A titled group of editor lines.</summary>
		public class InstrumentGroup
		{
			private readonly List<InstrumentGroupMember> m_members = new List<InstrumentGroupMember>();

			public InstrumentGroup(string title) { this.title = title; }
			public InstrumentGroup(string title, IEnumerable<InstrumentGroupMember> members) : this(title) { m_members.AddRange(members); }

			public readonly string title;
			public InstrumentGroupMember[] members => m_members.ToArray();
			public void Add(InstrumentGroupMember member) => m_members.Add(member);
		}

		/// <summary>The instruments of the alternative with index 'mix'.</summary>
		public abstract InstrumentenBuendel.Mix InstrumenteToMix(int mix, IReadonlyDoc doc);

		/// <summary>The lines of the bundle editor.</summary>
		public abstract IEnumerable<InstrumentGroup> Lines(IReadonlyDoc doc);

		/// <summary>
		/// The bundles of the first 'count' alternatives, leaving out empty ones and those equal
		/// to an earlier one (their numbers are appended to 'names', one line each). Mix 0, the
		/// reference (its column is fixed on the bundle pages), stays first even when empty, so a
		/// bundle's position is its alternative (026 RFFrame, 052 DerivateComponent).
		/// </summary>
		public InstrumentenBuendel NichtLeereNichtDoppelteBuendel(IReadonlyDoc doc, int count, StringBuilder names)
		{
			var result = new InstrumentenBuendel();
			for (int i = 0; i < count; i++)
			{
				var mix = InstrumenteToMix(i, doc);
				if (i > 0 && (mix.Length == 0 || result.Any(m => m.SameMembers(mix))))
				{
					names?.AppendLine(string.Format("Bündel {0} ist leer oder gleich einem anderen und wird nicht simuliert", i));
					continue;
				}
				result.Add(mix);
			}
			return result;
		}
	}
}
