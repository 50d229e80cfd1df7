/*
 * Collects facility switches from the loader's top-level DLL modules into a lookup keyed by name,
 * ignoring case, and binds app switches to public static properties or fields found by reflection.
 * GetSwitches uses the loader and provider kept by the base class. If two switches share a name,
 * the first is kept and a console warning is shown. Both EarlyBinding overloads pass the resolved
 * member to AppSwitch.Apply.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

using Evdavik.AppComposition.Markup;
using Evdavik.AppComposition.Modules;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Services;

namespace Evdavik.AppComposition.Facility
{
    public class YLoadedModules : LoadedModules
    {
        public YLoadedModules(YModuleLoader loader, ICentralServiceProvider provider) : base(loader, provider)
        {}

        public IReadOnlyDictionary<string, FacilitySwitch> GetSwitches()
        {
            if (loader == null)
            {
                throw new InvalidOperationException("AppSetup.Loader not set");
            }

            List<FacilitySwitch> all = new List<FacilitySwitch>();

            // Only top-level modules of type DLL contribute, and each one appends its switches to
            // the shared list.
            foreach (var mod in loader.toplevelmodules.OfType<DLL>())
            {
                mod.GetSwitches(all);
            }

            // Because names ignore case, "Debug" and "DEBUG" collide, so the later one is only
            // warned about.
            Dictionary<string, FacilitySwitch> dict = new Dictionary<string, FacilitySwitch>(StringComparer.OrdinalIgnoreCase);
            foreach (var x in all)
            {
                if (dict.ContainsKey(x.Name))
                {
                    provider.Console().Prompt("Doppelter Eintrag für Switch: " + x.Name, ConsoleCategory.Warning);
                }
                else
                {
                    dict.Add(x.Name, x);
                }
            }
            return dict;
        }

        public static void EarlyBinding(FacilitySwitch fswitch, AppSwitch aswitch)
        {
            aswitch.Apply(fswitch.member);
        }

        public static void EarlyBinding(Type containingClass, string membername, AppSwitch aswitch)
        {
            if (aswitch == null) throw new ArgumentNullException(membername + "/aswitch");

            MemberInfo[] mi;
            // Searches the given type first, then its ancestors, and stops at the first type that
            // has a match; typeof(object) itself is never searched.
            do
            {
                mi = containingClass.GetMember(membername, MemberTypes.Property | MemberTypes.Field, BindingFlags.Public | BindingFlags.Static);
                containingClass = containingClass.BaseType;
            } while (mi.Length == 0 && (containingClass != typeof(object)));

            // Throws when the walk found nothing or found several members.
            if (mi.Length != 1)
            {
                throw new InvalidOperationException("Membername " + membername + " not found, or not unique");
            }
            var m = mi[0];
            // The attribute must be declared on the member itself, because inherit is false.
            if (!m.GetCustomAttributes(typeof(ExternalSwitchAttribute), false).Any())
            {
                throw new InvalidOperationException("Membername " + membername + " not marked as ExternalSwitch");
            }
            aswitch.Apply(m);
        }
    }
}
