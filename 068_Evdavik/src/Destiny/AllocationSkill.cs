/*
 * Pairs an allocation delegate with the AllocationType flags that describe it and an optional
 * constant, which is NaN when the two-argument constructor is used.
 */
using System;

namespace Evdavik.Destiny {
	public struct AllocationSkill {
		public readonly AllocationFunction allocation;
		public readonly AllocationType allocationType;
		public readonly Double ConstValue;

		public AllocationSkill(AllocationType skill, AllocationFunction allocation) : this(skill, allocation, Double.NaN) {
			}

		public AllocationSkill(AllocationType skill, AllocationFunction allocation, Double constant) {
			// Zero means no DrawOrModify bit is set and equality with the mask means all of them
			// are; either case throws.
			if ((skill & AllocationType.DrawOrModify) == 0 || (skill & AllocationType.DrawOrModify) == AllocationType.DrawOrModify)
				throw new ArgumentException("AllocationSkill must specify either Drawing, or Modifying");
			this.allocation = allocation;
			this.allocationType = skill;
			this.ConstValue = constant;
			}
		}
}
