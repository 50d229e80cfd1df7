/*
 * Loads a code base through XModuleLoader and exposes what the top-level modules declare:
 * switches, nodes, and enum items grouped by key. Before the first successful Load these are
 * empty. Each is rebuilt from the modules on every access.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml.Serialization;
using Evdavik.AppComposition.Markup;
using Evdavik.AppComposition.Modules;

namespace Evdavik.AppComposition.Facility
{
	public class Facility
	{
		string[] m_codebase;
		DLL[] m_modules;
		DLL[] m_dlls;

		[XmlIgnore]
		public DLL[] Modules
		{
			get { return m_modules; }
		}

		[XmlIgnore]
		public List<string> DLLStatistics
		{
			get
			{
				if(m_dlls == null)
					return new List<string>();

				// One line per loaded DLL, top-level or not: its index, its count of "report"
				// items, and its switch and node counts.
				return m_dlls.Select((d, n) => $"{n}:{d["report"].Count} Reports, {d.SwitchCount} Switches {d.NodeCount} Nodes in {d.name}").ToList();
			}
		}

		[XmlIgnore]
		public string[] codebase
		{
			get { return m_codebase; }
			set
			{
				m_codebase = value;
				// Only the list behind DLLStatistics is cleared here.
				m_dlls = null;
			}
		}

		public bool  Load()
		{
			XModuleLoader ld = new XModuleLoader();
			if (! ld.Load(m_codebase))
				return false;

			m_modules = ld.toplevelmodules.Cast<DLL>().ToArray();

			m_dlls = ld.modules.Cast<DLL>().ToArray();

			return true;
		}

		public IEnumerable<FacilitySwitch> Switches
		{
			get
			{
				List<FacilitySwitch> fs = new List<FacilitySwitch>();
				if (Modules != null)
				{
					foreach (DLL d in Modules)
						d.GetSwitches(fs);
				}
				return fs;
			}
		}

		public IEnumerable<FacilityNode> Nodes
		{
			get
			{
				List<FacilityNode> fn = new List<FacilityNode>();
				if (Modules != null)
				{
					foreach (DLL d in Modules)
						d.GetNodes(fn);
				}
				return fn;
			}
		}

		public IEnumerable<KeyValuePair<string, AppEnum[]>> Enums
		{
			get
			{
				// Keys from all modules go into a set first, so each key is yielded once with
				// items gathered from every module in order. As an iterator, this runs only when
				// enumerated.
				var h = new HashSet<string>();

				if (Modules != null)
				{
					foreach (DLL d in Modules)
						d.GetEnumKeys(h);
				}

				foreach (string k in h)
				{
					var l = new List<AppEnum>();

					if (Modules != null)
					{
						foreach (DLL d in Modules)
							d.GetEnum(k, l);
					}

					yield return new KeyValuePair<string, AppEnum[]>(k, l.ToArray());
				}
			}
		}
	}
}
