using System;

namespace Evdavik.Infrastructure.Attributes
{
	/// <summary>
	/// Registers a class under Name in the catalogue named EnumName; the module loader reads these
	/// into its catalogues ("Node", "Report", "Extension", ...).
	/// </summary>
	[AttributeUsage(AttributeTargets.Class, AllowMultiple = true, Inherited = false)]
	public abstract class EnumClassAttribute : Attribute
	{
		protected EnumClassAttribute(string name, string description)
		{
			Name = name;
			Description = description;
		}

		public string Name { get; }
		public string Description { get; }
		/// <summary>
		/// Name of the catalogue the class is listed in.
		/// </summary>
		public abstract string EnumName { get; }
		public string Recommended { get; set; }
		public string Required { get; set; }
	}

	/// <summary>
	/// A tree node type; Category groups it in the app builder.
	/// </summary>
	public class NodeAttribute : EnumClassAttribute
	{
		public NodeAttribute(string name, string description) : base(name, description) { }
		public override string EnumName => "Node";
		public string Category { get; set; }
	}

	public class ExtensionAttribute : EnumClassAttribute
	{
		public ExtensionAttribute(string id, string context) : base(id, context) { }
		public override string EnumName => "Extension";
	}

	public class ReportAttribute : EnumClassAttribute
	{
		public ReportAttribute(string name, string description) : base(name, description) { }
		public override string EnumName => "Report";
	}

	public class OptionsPageAttribute : EnumClassAttribute
	{
		public OptionsPageAttribute(string id, string context) : base(id, context) { }
		public override string EnumName => "OptionsPage";
	}

	public class FrameAttribute : EnumClassAttribute
	{
		public FrameAttribute(string name, string description) : base(name, description) { }
		public override string EnumName => "Frame";
	}

	/// <summary>
	/// A catalogue file kind: Name is the catalogue entry, TargetType the class its XML holds.
	/// </summary>
	public class ConfigFileAttribute : EnumClassAttribute
	{
		public ConfigFileAttribute(string name, string description, Type targetType) : base(name, description)
		{
			TargetType = targetType;
		}
		public Type TargetType { get; }
		public override string EnumName => "ConfigFile";
	}

	/// <summary>
	/// A public static field or property the app setup may set (a switch).
	/// </summary>
	[AttributeUsage(AttributeTargets.Field | AttributeTargets.Property, AllowMultiple = false)]
	public class ExternalSwitchAttribute : Attribute
	{
		public ExternalSwitchAttribute(string description)
		{
			Description = description;
		}
		public string Description { get; }
		public string Category { get; set; }
		/// <summary>
		/// Replaces the "Namespace.Class.Member" switch name.
		/// </summary>
		public string ExplicitFullName { get; set; }
		/// <summary>
		/// Catalogue whose entries are the allowed values.
		/// </summary>
		public string EnumClass { get; set; }
		public bool Native { get; set; }
	}

	/// <summary>
	/// A public instance field or property of a node class set per node.
	/// </summary>
	[AttributeUsage(AttributeTargets.Field | AttributeTargets.Property, AllowMultiple = false)]
	public class NodeSwitchAttribute : Attribute
	{
		public NodeSwitchAttribute(string description)
		{
			Description = description;
		}
		public string Description { get; }
		public string EnumClass { get; set; }
	}

	/// <summary>
	/// A string-array switch whose values are column names, picked from the named column list
	/// (037 report nodes: AllowedColumns/PredefinedColumns).
	/// </summary>
	[AttributeUsage(AttributeTargets.Field | AttributeTargets.Property, AllowMultiple = false)]
	public class EnumColumnAttribute : Attribute
	{
		public EnumColumnAttribute(string title, string enumClass)
		{
			Title = title;
			EnumClass = enumClass;
		}
		public string Title { get; }
		public string EnumClass { get; }
	}

	/// <summary>
	/// Fixed list of values a switch may take.
	/// </summary>
	[AttributeUsage(AttributeTargets.Field | AttributeTargets.Property, AllowMultiple = false)]
	public class EnumArrayAttribute : Attribute
	{
		public EnumArrayAttribute(params string[] availableOptions)
		{
			AvailableOptions = availableOptions;
		}
		public string[] AvailableOptions { get; }
	}

	/// <summary>
	/// Category of the nodes and switches of an assembly that name none.
	/// </summary>
	[AttributeUsage(AttributeTargets.Assembly, AllowMultiple = false)]
	public class DefaultCategoryAttribute : Attribute
	{
		public DefaultCategoryAttribute(string name)
		{
			Name = name;
		}
		public string Name { get; }
	}

	/// <summary>
	/// Help page of a control class; an empty control name applies to the whole class.
	/// </summary>
	[AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
	public class HelpAttribute : Attribute
	{
		public readonly string control;
		public readonly string url;
		public HelpAttribute(string url) : this(string.Empty, url) { }
		public HelpAttribute(string control, string url)
		{
			this.control = control;
			this.url = url;
		}
	}
}
