/*
 * Records user, machine, input-device, display, network and runtime facts from Environment,
 * WinForms SystemInformation and the Visual Basic Network helper. Its fields can then be printed
 * one per line by BaseInfo's reflection dump.
 */
namespace Evdavik.Diagnostic
{
	using System;
	using System.Windows.Forms;

	public class SInfo: BaseInfo
	{
		public string DomainName;
		public string ComputerName;
		public string UserName;
		public bool DBCSenabled;
		public int MonitorCount;
		public bool MousePresent;
		public int MouseButtons;
		public bool NetworkAvailable;
		public bool PenWindows;
		public bool UserInteractive;
		/// <summary>
		/// A struct, so the dump shows its ToString text, e.g. "{Width=1920, Height=1080}".
		/// </summary>
		public System.Drawing.Size PrimaryMonitorSize;
		public string CLRVersion;

		public void LoadCurrent()
		{
			this.DomainName = System.Environment.UserDomainName;
			this.ComputerName = System.Environment.MachineName;
			this.UserName = System.Environment.UserName;
			this.DBCSenabled = System.Windows.Forms.SystemInformation.DbcsEnabled;
			this.MonitorCount=System.Windows.Forms.SystemInformation.MonitorCount;
			this.MousePresent=System.Windows.Forms.SystemInformation.MousePresent;
			this.MouseButtons=System.Windows.Forms.SystemInformation.MouseButtons;
			// A new Network helper is created for each call; the value is read once and not
			// updated later.
			this.NetworkAvailable=(new Microsoft.VisualBasic.Devices.Network()).IsAvailable;
			this.PenWindows=System.Windows.Forms.SystemInformation.PenWindows;
			this.UserInteractive=System.Environment.UserInteractive;
			this.PrimaryMonitorSize=System.Windows.Forms.SystemInformation.PrimaryMonitorSize;
			// This is the runtime's version, not the OS version.
			this.CLRVersion=System.Environment.Version.ToString();
		}
		public override string ToString()
		{
			return string.Join("\r\n",BaseInfo.MemberToString(this));
		}
	}
}
