/*
 * Holds total and available physical and virtual memory in bytes, copied from the Visual Basic
 * ComputerInfo helper when LoadCurrent runs.
 */
namespace Evdavik.Diagnostic
{
	public class MemInfo
	{
		public ulong TotalPhys;
		public ulong AvailPhys;
		public ulong TotalVirtual;
		public ulong AvailVirtual;
	
		public MemInfo()
		{
		}

		public void LoadCurrent()
		{
			Microsoft.VisualBasic.Devices.ComputerInfo info = new Microsoft.VisualBasic.Devices.ComputerInfo();
			this.TotalPhys = info.TotalPhysicalMemory;
			this.AvailPhys = info.AvailablePhysicalMemory;
			this.TotalVirtual=info.TotalVirtualMemory;
			this.AvailVirtual=info.AvailableVirtualMemory;
		}

		/// <summary>
		/// Integer division turns each byte count into whole kibibytes and drops the remainder;
		/// each further call divides by 1024 again.
		/// </summary>
		private void Div1024()
		{
			this.TotalPhys/=1024;
			this.AvailPhys/=1024;
			this.TotalVirtual/=1024;
			this.AvailVirtual/=1024;
		}
	}
}
