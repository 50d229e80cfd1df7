/*
 * Collects the memory, system, region, number-format, CPU and OS sections into one object and
 * renders them as an indented text report. Either construct it with true or call LoadCurrent
 * before ToString.
 */
namespace Evdavik.Diagnostic
{
	using System.Collections.Generic;

	public class CurrentSystem 
	{
		public System.Globalization.NumberFormatInfo number;
		public Rinfo region;
		public MemInfo memory;
		public CPUInfo cpu;
		public SInfo system;
		public OSInfo os;

		public CurrentSystem()
		{
		}
		/// <summary>
		/// Passing false leaves every section null, the same as the parameterless constructor.
		/// </summary>
		public CurrentSystem(bool loadcurrent)
		{
			if (loadcurrent)
				this.LoadCurrent();
		}

		/// <summary>
		/// Constructs and loads every section.
		/// </summary>
		public void LoadCurrent()
		{
			this.memory = new MemInfo();
			this.cpu = new CPUInfo();
			this.system = new SInfo();
			this.region = new Rinfo();
			this.os = new OSInfo();
			this.number=System.Globalization.NumberFormatInfo.CurrentInfo;
			// Every section is created before any is loaded. If one load throws, the later
			// sections exist but keep default values.
			this.cpu.LoadCurrent();
			this.system.LoadCurrent();
			this.region.LoadCurrent();
			this.memory.LoadCurrent();
			this.os.LoadCurrent();
		}
		/// <summary>
		/// Each section gives a heading line, then its member lines indented two spaces and joined
		/// with CRLF. MemberToString calls GetType on each section, so every section must be
		/// non-null.
		/// </summary>
		public override string ToString()
		{
			List<string> l = new List<string>();
			l.Add("Memory");
			l.Add("  "+string.Join("\r\n  ",BaseInfo.MemberToString(memory)));
			l.Add("System");
			l.Add("  "+string.Join("\r\n  ",BaseInfo.MemberToString(system)));
			l.Add("Region");
			l.Add("  "+string.Join("\r\n  ",BaseInfo.MemberToString(region)));
			l.Add("Number");
			l.Add("  "+string.Join("\r\n  ",BaseInfo.MemberToString(number)));
			l.Add("CPU");
			l.Add("  "+string.Join("\r\n  ",BaseInfo.MemberToString(cpu)));
			l.Add("OS");
			l.Add("  "+string.Join("\r\n  ",BaseInfo.MemberToString(os)));
			return string.Join("\r\n",l.ToArray());
		}
	}
}
