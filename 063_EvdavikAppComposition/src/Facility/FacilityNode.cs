/*
 * Describes a node class found in a module, together with its attribute, its assembly and the
 * switches it declares. The constructor scans the class once by reflection. Category resolves a
 * name on each access, from the attribute or else from the assembly.
 */
using System;
using System.Collections.Generic;
using System.Reflection;
using Evdavik.AppComposition.Markup;
using Evdavik.Infrastructure.Attributes;

namespace Evdavik.AppComposition.Facility
{
	public class FacilityNode
	{
		public Assembly assembly    { get; }
		public NodeAttribute node   { get; }
		public Type type			{ get; }
		public List<FacilityNodeSwitch> switches { get; }

		public FacilityNode(Assembly assembly, NodeAttribute na, Type t)
		{
			this.assembly = assembly;
			node = na;
			type = t;

			switches = new List<FacilityNodeSwitch>();
			// Public instance fields marked with NodeSwitchAttribute come first, then public
			// properties. A marked property is kept only if it has both a getter and a setter.
			foreach (FieldInfo fi in t.GetFields(BindingFlags.Instance | BindingFlags.Public))
			{
				NodeSwitchAttribute nsa = fi.GetCustomAttribute<NodeSwitchAttribute>(false);
				if (nsa != null)
				{
					// The options are null when the member has no EnumArrayAttribute. All
					// attributes, inherited ones included, are kept with the switch.
					FacilityNodeSwitch fns = new FacilityNodeSwitch(fi.Name, fi.FieldType, nsa.Description, nsa.EnumClass, fi.GetCustomAttribute<EnumArrayAttribute>(false)?.AvailableOptions, fi.GetCustomAttributes(true));
					switches.Add(fns);
				}
			}

			foreach (PropertyInfo pi in t.GetProperties(BindingFlags.Instance | BindingFlags.Public))
			{
				if (pi.CanRead && pi.CanWrite)
				{
					NodeSwitchAttribute nsa = pi.GetCustomAttribute<NodeSwitchAttribute>(false);
					if (nsa != null)
					{
						FacilityNodeSwitch fns = new FacilityNodeSwitch(pi.Name, pi.PropertyType, nsa.Description, nsa.EnumClass, pi.GetCustomAttribute<EnumArrayAttribute>(false)?.AvailableOptions, pi.GetCustomAttributes(true));
						switches.Add(fns);
					}
				}
			}
		}

		/// <summary>
		/// An empty node category falls back to the assembly's DefaultCategoryAttribute name, but
		/// only when exactly one is declared. Otherwise the assembly's simple name is used.
		/// </summary>
		public string Category
			{ get
				{ if (string.IsNullOrEmpty(node.Category))
					{ var x = assembly.GetCustomAttributes(typeof(DefaultCategoryAttribute), false);
						if (x.Length == 1)
							return ((DefaultCategoryAttribute)x[0]).Name;

						return assembly.GetName().Name;
					}
					else 
						return node.Category;
				}
			}

		public string NodeType => node.Name;
	}

	/// <summary>
	/// Holds one member switch of a node class; every value is fixed at construction.
	/// </summary>
	public class FacilityNodeSwitch
	{
		public Type  MemberType   { get; }
		public string    name         { get; }
		public string    description  { get; }
		public string   EnumClass { get; }
		public string[] EnumItems { get; }
		public object[] Attributes { get; }

		public FacilityNodeSwitch(string name, Type MemberType, string description, string EnumClass, string[] enumItems, object[] attributes)
		{
			this.name        = name;
			this.MemberType  = MemberType;
			this.description = description;
			this.EnumClass   = EnumClass;
			this.Attributes  = attributes;
			this.EnumItems   = enumItems;
		}
	}
}
