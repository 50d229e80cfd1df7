/*
 * Same scan as XModuleLoader, but every EnumClassAttribute becomes an enum item, NodeAttribute
 * included, so no nodes are recorded. Its loader service builds YLoadedModules instead of
 * LoadedModules.
 */
using System;
using Evdavik.AppComposition.Modules;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Intern;
using Evdavik.AppComposition.Markup;


namespace Evdavik.AppComposition.Facility
{
	public class YModuleLoader : ModuleLoader
	{
		protected override XDLL CreateDLL(string name)
		{
			return new DLL(name);
		}

		protected override void CheckClass(XDLL dll, Type t)
		{
			DLL x = (DLL)dll;
			// Each ExternalSwitchAttribute on a public static property or field yields its own
			// FacilitySwitch, so a member with several such attributes appears several times.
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
				x[a.EnumName].Add(new AppEnum(a.Name, t, a.Description, a));
			}
		}


		public override ServiceInformation GetLoaderService()
		{
			return new DependentServiceInformation<ILoadedModules>(AppSetup.LoadedModules,
								provider =>	new YLoadedModules(this, provider));
		}
	}
}
