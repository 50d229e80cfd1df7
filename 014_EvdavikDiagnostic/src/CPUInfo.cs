/*
 * Reads processor architecture, type, count and family/model/stepping into plain int fields. It
 * calls the native GetSystemInfo and translates the native codes into the class's private
 * numbering. The public enums give the native codes used to decode the structure.
 */
namespace Evdavik.Diagnostic
{
	using System;
	using System.Runtime.InteropServices;

	public class CPUInfo
	{
		public int cpu = 0;
		public int proc = 0;
		public int cpucount = 0;
		public int cpumodel = 0;
		public int cpustepping = 0;
		public int cpufamily = 0;

		/// <summary>
		/// Field order and sizes must match the native structure that GetSystemInfo fills in place;
		/// reordering or resizing one field shifts every later value.
		/// </summary>
		private struct _SYSTEM_INFO
		{
			public int wProcessorArchitecture;
			public int dwPageSize;
			public IntPtr lpMinimumApplicationAddress;
			public IntPtr lpMaximumApplicationAddress;
			public IntPtr dwActiveProcessorMask;
			public int dwNumberOfProcessors;
			public int dwProcessorType;
			public int dwAllocationGranularity;
			public ushort wProcessorLevel;
			public ushort wProcessorRevision;
		}

		[DllImport("kernel32.dll", EntryPoint = "GetSystemInfo", CallingConvention = CallingConvention.StdCall)]
		private static extern void GetSystemInfo(ref CPUInfo._SYSTEM_INFO info);

		public enum PROCESSOR_ARCHITECTURE
		{
			INTEL = 0,
			MIPS = 1,
			ALPHA = 2,
			PPC = 3,
			SHX = 4,
			ARM = 5,
			IA64 = 6,
			ALPHA64 = 7,
			MSIL = 8,
			AMD64 = 9,
			IA32_ON_WIN64 = 10,
		}

		public enum PROCESSOR
		{
			INTEL_386 = 386,
			INTEL_486 = 486,
			INTEL_PENTIUM = 586,
			INTEL_IA64 = 2200,
			AMD_X8664 = 8664,
			MIPS_R4000 = 4000,
			ALPHA_21064 = 21064,
			PPC_601 = 601,
			PPC_603 = 603,
			PPC_604 = 604,
			PPC_620 = 620,
			HITACHI_SH3 = 10003,
			HITACHI_SH3E = 10004,
			HITACHI_SH4 = 10005,
			MOTOROLA_821 = 821,
			SHx_SH3 = 103,
			SHx_SH4 = 104,
			STRONGARM = 2577,
			ARM720 = 1824,
			ARM820 = 2080,
			ARM920 = 2336,
			ARM_7TDMI = 70001,
			OPTIL = 18767
		}			

		/// <summary>
		/// Private numbering stored as plain ints in the public cpu field, so readers see only the
		/// number, e.g. 7 for amd64.
		/// </summary>
		private enum cputype
		{
			unknown = 0,
			intel = 1,
			mips = 2,
			alpha = 3,
			ppc = 4,
			ia64 = 5,
			ia32onWin64 = 6,
			amd64 = 7,
		}
		private enum proctype
		{
			i386 = 1,
			i486 = 2,
			pentium = 3,
		}

		public CPUInfo()
		{
		}

		/// <summary>
		/// The runtime's processor count is taken first so the object still carries a count if the
		/// native call is unavailable.
		/// </summary>
		public void LoadCurrent()
		{
			this.cpucount = System.Environment.ProcessorCount;
			_SYSTEM_INFO SI = new _SYSTEM_INFO();
			try { GetSystemInfo(ref SI); }
			catch (Exception e) when (e is DllNotFoundException || e is EntryPointNotFoundException)
			{
				// kernel32 exists only on Windows; elsewhere (Mono) only the runtime's processor count
				// set above stands in.
				return;
			}
			// Architectures without a case here (ARM, MSIL, SHX and the others) leave cpu
			// unchanged, which is 0 (unknown) on a fresh object.
			switch ((PROCESSOR_ARCHITECTURE)SI.wProcessorArchitecture)
			{
				case PROCESSOR_ARCHITECTURE.INTEL:
					this.cpu = (int)cputype.intel;
					break;
				case PROCESSOR_ARCHITECTURE.MIPS:
					this.cpu = (int)cputype.mips;
					break;
				case PROCESSOR_ARCHITECTURE.ALPHA:
					this.cpu = (int)cputype.alpha;
					break;
				case PROCESSOR_ARCHITECTURE.PPC:
					this.cpu = (int)cputype.ppc;
					break;
				case PROCESSOR_ARCHITECTURE.IA64:
					this.cpu = (int)cputype.ia64;
					break;
				case PROCESSOR_ARCHITECTURE.IA32_ON_WIN64:
					this.cpu = (int)cputype.ia32onWin64;
					break;
				case PROCESSOR_ARCHITECTURE.AMD64:
					this.cpu = (int)cputype.amd64;
					break;
			}
			// Replaces the runtime's count with the count the OS reports.
			this.cpucount = SI.dwNumberOfProcessors;
			// Only the three Intel types are mapped; any other processor type leaves proc at 0.
			switch ((PROCESSOR)SI.dwProcessorType)
			{
				case PROCESSOR.INTEL_386:
					this.proc = (int)proctype.i386;
					break;
				case PROCESSOR.INTEL_486:
					this.proc = (int)proctype.i486;
					break;
				case PROCESSOR.INTEL_PENTIUM:
					this.proc = (int)proctype.pentium;
					break;
			}
			this.cpufamily = SI.wProcessorLevel;
			this.cpumodel = SI.wProcessorRevision;
			// For Pentium-class CPUs the revision word is split: the high byte is the model and
			// the low byte is the stepping, so 0x0F0A gives model 15, stepping 10. Otherwise
			// cpumodel holds the whole word and cpustepping stays 0.
			if (this.proc == (int)proctype.pentium)
			{
				this.cpustepping = SI.wProcessorRevision & 0xFF;
				this.cpumodel = (SI.wProcessorRevision & 0xFF00)>>8;
			}
		}

	}
}
