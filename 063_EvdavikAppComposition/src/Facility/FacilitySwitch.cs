/*
 * Describes a static member marked with ExternalSwitchAttribute in a loaded assembly. The
 * constructor rejects null arguments, reads the default value once, and takes the switch type from
 * the field or property type. Name and Category are resolved on each access from the attribute,
 * falling back to the member's class or the assembly.
 */
using System;
using System.Reflection;
using Evdavik.AppComposition.Markup;
using Evdavik.Infrastructure.Attributes;

namespace Evdavik.AppComposition.Facility
{
	public class FacilitySwitch
	{
		public Assembly                 assembly { get; }
		public ExternalSwitchAttribute externalswitch { get; }
		public MemberInfo              member { get; }
		public string					DefaultValue { get; }
		public Type SwitchType { get; }

#region Construction
		public FacilitySwitch(Assembly assembly, ExternalSwitchAttribute esa, MemberInfo info)
		{
			this.assembly = assembly ?? throw new ArgumentNullException(nameof(assembly));
			this.externalswitch = esa ?? throw new ArgumentNullException(nameof(esa));
			this.member = info ?? throw new ArgumentNullException(nameof(info));

			// The AppSwitch getter reads assembly and member, so both must be assigned before this
			// line.
			DefaultValue = AppSwitch.MemberValue;

			if (info is FieldInfo fi)
				SwitchType = fi.FieldType;
			else if (info is PropertyInfo pi)
				SwitchType = pi.PropertyType;
		}
#endregion

#region Pulugin
		public string[] EnumOptions => member.GetCustomAttribute<EnumArrayAttribute>(false)?.AvailableOptions;
#endregion

#region Access
		public override string ToString()
		{
			return GetType().Name + ":" + Name;
		}

		public string Category
		{ get
			{
				if (string.IsNullOrEmpty(externalswitch.Category))
				{
					var x = assembly.GetCustomAttributes(typeof(DefaultCategoryAttribute), false);
					if (x.Length == 1)
						return ((DefaultCategoryAttribute)x[0]).Name;

					return assembly.GetName().Name;
				}
				else 
					return externalswitch.Category;
			}
		}

		AppSwitch AppSwitch
		{ get
			{
				AppSwitch a = new AppSwitch()
				{	AssemblyName = assembly.GetName().Name,
					ClassName    = member.ReflectedType.FullName,
					MemberName   = member.Name
				};
				a.Read(new TypeReader());
				return a;
			}
		}

		public string Name
		{ get
			{
				if (! string.IsNullOrEmpty(externalswitch.ExplicitFullName) )
					return externalswitch.ExplicitFullName;

				// Without an explicit name, member Timeout found on class Ns.Settings is named
				// "Ns.Settings.Timeout".
				return member.ReflectedType.FullName + "." + member.Name;
			}
		}
#endregion
	}
}
