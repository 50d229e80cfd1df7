/*
 * Module loader that records two kinds of data into the DLL created for each class's module. For
 * every class it checks, it records the static switches, and from the class-level attributes it
 * records enum items and nodes. Facility reads these DLLs after Load.
 */
using System;
using Evdavik.AppComposition.Modules;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Intern;
using Evdavik.AppComposition.Markup;

namespace Evdavik.AppComposition.Facility
{
	public class XModuleLoader : ModuleLoader
	{
		protected override XDLL CreateDLL(string name)
		{
			return new DLL(name);
		}

		protected override void CheckClass(XDLL dll, Type t)
		{
			// The cast relies on CreateDLL producing a DLL.
			DLL x = (DLL)dll;
			foreach (var p in t.GetProperties(System.Reflection.BindingFlags.Static|System.Reflection.BindingFlags.Public))
			{
				foreach (ExternalSwitchAttribute a in p.GetCustomAttributes(typeof(ExternalSwitchAttribute), false))
				{
					x.AddSwitch(new FacilitySwitch(t.Assembly, a, p));
				}
			}
			foreach (var f in t.GetFields(System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.Public))
			{
				foreach (ExternalSwitchAttribute a in f.GetCustomAttributes(typeof(ExternalSwitchAttribute), false))
				{
					x.AddSwitch(new FacilitySwitch(t.Assembly, a, f));
				}
			}
			foreach (EnumClassAttribute a in t.GetCustomAttributes(typeof(EnumClassAttribute), false))
			{
				// A NodeAttribute is also an EnumClassAttribute. It becomes a node and stays out
				// of the enum lists, while any other attribute adds an item to the list named by
				// its EnumName.
				if (a is NodeAttribute fnx)
					x.AddNode(new FacilityNode(t.Assembly, fnx, t));
				else
					x[a.EnumName].Add(new AppEnum(a.Name, t, a.Description, a));
			}
		}


		public override ServiceInformation GetLoaderService()
		{
			return new DependentServiceInformation<ILoadedModules>(AppSetup.LoadedModules,
								provider =>	new LoadedModules(this, provider));
		}
	}
}
