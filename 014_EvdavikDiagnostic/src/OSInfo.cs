/*
 * Describes the running Windows version. LoadCurrent first stores ComputerInfo's name, platform
 * and version strings. It then fills version numbers, service pack, suite mask and product type
 * from GetVersionEx, or from Environment.OSVersion when the native call cannot be found.
 * OperatingSystem turns these numbers into a readable description.
 */
namespace Evdavik.Diagnostic
{
	using System;
	using System.Runtime.InteropServices;

	public class OSInfo
	{
		public int MajorVersion;
		public int MinorVersion;
		public int BuildNumber;
		public int PlatformId;
		public string CSDVersion;
		public int ServicePackMajor;
		public int ServicePackMinor;
		public int SuiteMask;
		public int ProductType;

		/// <summary>
		/// These three strings come from ComputerInfo and are independent of the numeric fields
		/// filled from the native structure.
		/// </summary>
		public string Fullname;
		public string Platform;
		public string Version;

		/// <summary>
		/// Field order and sizes must match the native OSVERSIONINFOEX. szCSDVersion is marshalled
		/// as a fixed 128-character inline buffer, so every field after it depends on that size.
		/// </summary>
		private struct _OSVERSIONINFOEX
		{
			public uint dwOSVersionInfoSize;
			public uint dwMajorVersion;
			public uint dwMinorVersion;
			public uint dwBuildNumber;
			public uint dwPlatformId;
			[MarshalAs(UnmanagedType.ByValTStr, SizeConst=128)] 
			public string szCSDVersion;
			public ushort wServicePackMajor;
			public ushort wServicePackMinor;
			public ushort wSuiteMask;
			public byte wProductType;
			public byte wReserved;
		}

		[DllImport("kernel32.dll",EntryPoint="GetVersionEx")]
		private static extern void GetVersionEx(ref _OSVERSIONINFOEX info);

		/// <summary>
		/// Bit values of wSuiteMask; several can be set at once.
		/// </summary>
		[Flags]
		public enum VER_SUITE
		{
			SMALLBUSINESS=0x00000001,
			ENTERPRISE=0x00000002,
			BACKOFFICE=0x00000004,
			COMMUNICATIONS=0x00000008,
			TERMINAL=0x00000010,
			SMALLBUSINESS_RESTRICTED=0x00000020,
			EMBEDDEDNT=0x00000040,
			DATACENTER=0x00000080,
			SINGLEUSERTS=0x00000100,
			PERSONAL=0x00000200,
			BLADE=0x00000400,
			EMBEDDED_RESTRICTED=0x00000800,
			SECURITY_APPLIANCE=0x00001000,
			STORAGE_SERVER=0x00002000,
			COMPUTE_SERVER=0x00004000
		}

		public OSInfo()
		{
		}

		public void LoadCurrent()
		{
			Microsoft.VisualBasic.Devices.ComputerInfo info = new Microsoft.VisualBasic.Devices.ComputerInfo();
			this.Platform=info.OSPlatform;
			this.Fullname = info.OSFullName;
			this.Version = info.OSVersion;
			_OSVERSIONINFOEX osvi=new _OSVERSIONINFOEX();
			osvi.dwOSVersionInfoSize = 248;
			// The native call reads this size to tell which structure version it received, so it
			// must equal the marshalled size of this struct.
			osvi.dwOSVersionInfoSize = (uint)Marshal.SizeOf(osvi);
			try { GetVersionEx(ref osvi); }
			catch (Exception e) when (e is DllNotFoundException || e is EntryPointNotFoundException)
			{
				// kernel32 exists only on Windows; elsewhere (Mono) the runtime's OS version stands in.
				var v = Environment.OSVersion;
				// The fallback supplies only version, build, platform and service-pack text.
				// ServicePackMajor/Minor, SuiteMask and ProductType stay 0, so the description
				// gets no product-type or suite suffix.
				osvi.dwMajorVersion = (uint)v.Version.Major;
				osvi.dwMinorVersion = (uint)v.Version.Minor;
				osvi.dwBuildNumber = (uint)v.Version.Build;
				osvi.dwPlatformId = (uint)v.Platform;
				osvi.szCSDVersion = v.ServicePack;
			}
			this.MajorVersion = (int)osvi.dwMajorVersion;
			this.MinorVersion = (int)osvi.dwMinorVersion;
			this.BuildNumber = (int)osvi.dwBuildNumber;
			this.PlatformId = (int)osvi.dwPlatformId;
			this.CSDVersion = osvi.szCSDVersion;
			this.ServicePackMajor = osvi.wServicePackMajor;
			this.ServicePackMinor = osvi.wServicePackMinor;
			this.SuiteMask = osvi.wSuiteMask;
			this.ProductType = osvi.wProductType;
			string os=this.OperatingSystem;
		}

		/// <summary>
		/// Example: Major 6, Minor 1, ProductType 1, CSDVersion "Service Pack 1", build 7601,
		/// platform 2, SP 1.0 gives "Windows 7 Service Pack 1; 6.1.7601.2:SP 1.0, NTWorkstation".
		/// </summary>
		public string OperatingSystem
		{
			get
			{
				string os = string.Empty;
				
				// Major versions other than 4, 5 and 6, and minor versions without a case, leave
				// the name empty, so the result starts with a space.
				if (MajorVersion == 4)
				{
					switch (MinorVersion)
					{
						case 0:
							os="Windows 95/NT";
							break;
						case 10:
							os="Windows 98";
							break;
						case 90:
							os="Windows Me";
							break;	
					}
				}
				else if (MajorVersion == 5)
				{
					switch (MinorVersion)
					{
						case 0:
							os="Windows 2000";
							break;
						case 1:
							os="Windows XP";
							break;
						case 2:
							os="Windows .NET Server";
							break;	
					}
				}
				else if (MajorVersion == 6)
				{
					// Any major-6 system whose ProductType is not 1 is named Windows Server 2008,
					// whatever its minor version.
					if (ProductType == 1)
					{
						switch (MinorVersion)
						{
							case 0:
								os="Windows Vista";
								break;
							case 1:
								os="Windows 7";
								break;
							case 2:
								os="Windows 8";
								break;
							case 3:
								os="Windows 8.1";
								break;
						}
					}
					else
						os = "Windows Server 2008";
				}
				string build = string.Format("{0} {1}; {2}.{3}.{4}.{5}:SP {6}.{7}",os,CSDVersion,MajorVersion,MinorVersion,BuildNumber,PlatformId, ServicePackMajor, ServicePackMinor);

				// Each suite bit is tested separately and appended in this fixed order, so several
				// suffixes can follow one another.
				if ((SuiteMask & (int)VER_SUITE.PERSONAL) == (int)VER_SUITE.PERSONAL)
					build += ", Personal/Home";
				if ((SuiteMask & (int)VER_SUITE.ENTERPRISE) == (int)VER_SUITE.ENTERPRISE)
					build += ", Advanced/Enterprise";

				// ProductType holds one value, so at most one of these three suffixes is added.
				if (ProductType == 1)
					build += ", NTWorkstation";
				if (ProductType == 2)
					build += ", NTDomainController";
				if (ProductType == 3)
					build += ", NTServer";

				if ((SuiteMask & (int)VER_SUITE.BACKOFFICE) == (int)VER_SUITE.BACKOFFICE)
					build += ", BackOffice";
				
				if ((SuiteMask & (int)VER_SUITE.BLADE) == (int)VER_SUITE.BLADE)
					build += ", .NET Web-Server";
				if ((SuiteMask & (int)VER_SUITE.DATACENTER) == (int)VER_SUITE.DATACENTER)
					build += ", Datacenter Server";
				if ((SuiteMask & (int)VER_SUITE.SMALLBUSINESS) == (int)VER_SUITE.SMALLBUSINESS)
					build += ", Small Buisness Server";
				return build;
			}
		}
	}
}
