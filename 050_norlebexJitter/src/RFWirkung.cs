/*
 * Describes one fluctuation target and the elasticities acting on it, in a form that can be
 * serialized to XML and bound to a UI, plus a bit set of the mixes it belongs to. SimWirkung1 and
 * SimWirkung2 turn it into a FluctuationImpact for simulation. They pass only enabled
 * elasticities, each cloned for simulation, and a predicate that tests each index with
 * IsIndexInMix.
 */
using Evdavik.Aggr;
// using Evdavik.Classes;
using Evdavik.Fluctuation;
using Evdavik.Properties;
using Evdavik.Sim;
// using Evdavik.Writer;
using teldarel.data;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Diagnostics;
using System.Linq;
using System.Xml.Serialization;

namespace norlebex.Jitter
{
	[DebuggerDisplay("RFWirkung {Target} with {Elasticities.Count} Elasticities")]
	public class RFWirkung : IMixable
	{
		[XmlElement("Target")]
		public string __Target
		{
			get { return Target?.Name; }
			set { Target = StringID<Fluct>.Create(value); }
		}

        [XmlIgnore]
        public StringID<Fluct> Target { get; set; }

        public BindingList<RFElast> Elasticities { get; }

        public RFWirkung()
        {
            Elasticities = new BindingList<RFElast>();
        }

        public FluctuationImpact SimWirkung1
		{
			get
			{
				return FluctuationImpact.Create(Target, Elasticities.Where(x => !x.Disabled).Select(x => x.CloneToSim1()), index => this.IsIndexInMix(index));
			}
		}

        public FluctuationImpact SimWirkung2(Dictionary<string, double[]> planannahmePerPeriod)
        {
            // Each enabled elasticity's factor must be a key in the dictionary; otherwise the
            // indexer throws KeyNotFoundException once the sequence is enumerated.
            return FluctuationImpact.Create(Target, Elasticities.Where(x => !x.Disabled).Select(x => x.CloneToSim2(planannahmePerPeriod[x.Risikofaktor])), index => this.IsIndexInMix(index));
        }

        public override string ToString()
        {
            return $"Target:{Target}";
        }

		/// <summary>
		/// Defaults to Mix31 and is written to XML as its int value through __Mix.
		/// </summary>
		private Mix m_mix = Mix.Mix31;

		[XmlElement("Mix")]
		public int __Mix
		{
			get { return (int)m_mix; }
			set { m_mix = (Mix)value; }
		}

		[XmlIgnore]
		public Mix Mixe
		{
			get { return m_mix; }
			set { m_mix = value; }
		}

		#region IMix

		/// <summary>
		/// Each MixN property reads, sets or clears only its own bit in m_mix and leaves the other
		/// bits unchanged.
		/// </summary>
		[XmlIgnore]
		public bool Mix0
		{
			get { return (m_mix & Mix.Mix0) != 0; }
			set { if (value) m_mix |= Mix.Mix0; else m_mix &= ~Mix.Mix0; }
		}
		[XmlIgnore]
		public bool Mix1
		{
			get { return (m_mix & Mix.Mix1) != 0; }
			set { if (value) m_mix |= Mix.Mix1; else m_mix &= ~Mix.Mix1; }
		}
		[XmlIgnore]
		public bool Mix2
		{
			get { return (m_mix & Mix.Mix2) != 0; }
			set { if (value) m_mix |= Mix.Mix2; else m_mix &= ~Mix.Mix2; }
		}
		[XmlIgnore]
		public bool Mix3
		{
			get { return (m_mix & Mix.Mix3) != 0; }
			set { if (value) m_mix |= Mix.Mix3; else m_mix &= ~Mix.Mix3; }
		}
		[XmlIgnore]
		public bool Mix4
		{
			get { return (m_mix & Mix.Mix4) != 0; }
			set { if (value) m_mix |= Mix.Mix4; else m_mix &= ~Mix.Mix4; }
		}
		[XmlIgnore]
		public bool Mix5
		{
			get { return (m_mix & Mix.Mix5) != 0; }
			set { if (value) m_mix |= Mix.Mix5; else m_mix &= ~Mix.Mix5; }
		}
		[XmlIgnore]
		public bool Mix6
		{
			get { return (m_mix & Mix.Mix6) != 0; }
			set { if (value) m_mix |= Mix.Mix6; else m_mix &= ~Mix.Mix6; }
		}
		[XmlIgnore]
		public bool Mix7
		{
			get { return (m_mix & Mix.Mix7) != 0; }
			set { if (value) m_mix |= Mix.Mix7; else m_mix &= ~Mix.Mix7; }
		}
		[XmlIgnore]
		public bool Mix8
		{
			get { return (m_mix & Mix.Mix8) != 0; }
			set { if (value) m_mix |= Mix.Mix8; else m_mix &= ~Mix.Mix8; }
		}

		#endregion
	}
}
