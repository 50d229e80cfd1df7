/*
 * Turns the switches, nodes and enum classes found by a Facility into arrays of XML-serializable
 * records, and keeps the code base as a directory plus file names relative to it. An Arrangement
 * is either built from a loaded Facility or deserialized. A deserialized instance may know only
 * codebase and CodeDirectory; LoadFacility() then rebuilds the full paths, loads a new Facility
 * and refills Nodes, Switches and Enums. Each record copies its values from the matching Facility
 * type once, in its constructor. The collection wrappers look items up by name, ignoring case.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.Xml.Serialization;
using Evdavik.AppComposition.Facility;
using Evdavik.AppComposition.Markup;


namespace Evdavik.AppComposition.Arrangement
{
	public class Arrangement 
	{
		public string[]			codebase { get; set; }
		public ArrangementSwitches  Switches;
		public ArrangementNodes     Nodes;
		public ArrangementEnums     Enums;
		public string				CodeDirectory { get; set; }

		public Arrangement()
		{
		}

		public Arrangement(Facility.Facility fac)
		{
			LoadFacility(fac);
		}

		/// <summary>
		/// Construction from a Facility always assigns all three, while a deserialized instance may
		/// lack any of them.
		/// </summary>
		public bool		IsValid		=> Enums != null && Nodes != null && Switches != null;

		/// <summary>
		/// Replaces all three collections with fresh copies of the facility's content, then splits
		/// the facility's code base into CodeDirectory and file names.
		/// </summary>
		protected void LoadFacility(Facility.Facility fac)
		{
			this.Nodes		= new ArrangementNodes(fac.Nodes);
			this.Switches	= new ArrangementSwitches(fac.Switches);
			this.Enums		= new ArrangementEnums(fac.Enums);
			this.SetAbsoluteCodeBase(fac.codebase);
		}

		/// <summary>
		/// Rewrites the entries of the passed array in place and stores that same array as
		/// codebase; null or empty input leaves both properties unchanged. A single path is split
		/// by FileInfo, so "C:\app\x.dll" gives CodeDirectory "C:\app" with no trailing separator,
		/// unlike the several-path case.
		/// </summary>
		public void SetAbsoluteCodeBase(string[] value)
		{
			if (value == null)
				return;

			if (value.Length == 0)
				return;

			if (value.Length == 1)
			{
				FileInfo fi = new FileInfo(value[0]);
				value[0] = fi.Name;
				this.CodeDirectory = fi.DirectoryName;
			}
			else
			{
				// Common prefix length, ignoring case. For "C:\app\x.dll" and "C:\app\y.dll", n is
				// 7, so dir is "C:\app\" and the entries become "x.dll" and "y.dll". The prefix
				// is cut back to end at a directory separator.
				int   n	= int.MaxValue;
				for(int m=1; m < value.Length; m++)
					n = Math.Min(n, value[0].FirstDifference(value[m]));
				// With "C:\app\xa.dll" and "C:\app\xb.dll" the first difference is at 8, the
				// backward search from index 7 finds the separator at 6, and n becomes 7. If the
				// prefix holds no separator, the search returns -1 and n becomes 0, so
				// CodeDirectory is empty and the entries stay whole.
				if (n > 0)
					n = value[0].LastIndexOfAny(new[] { Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar }, Math.Min(n, value[0].Length) - 1) + 1;
				
				string dir = value[0].Substring(0, n);
				for(int m=0; m < value.Length; m++)
					value[m] = value[m].Substring(n);

				CodeDirectory = dir;
			}
			codebase = value;
		}
			

		/// <summary>
		/// Combines CodeDirectory with each non-empty entry, loads the result through a new
		/// Facility and, on success, refills the collections, which splits the code base again.
		/// Returns false and changes nothing when codebase is null or the load fails.
		/// </summary>
		public bool	LoadFacility()
		{
			if (codebase == null)
				return false;

			Facility.Facility fac = new Facility.Facility() { codebase = (from c in codebase where !string.IsNullOrEmpty(c) select Path.Combine(CodeDirectory, c)).ToArray() };
			if (! fac.Load())
				return false;

			LoadFacility(fac);
			return true;
		}

		/// <summary>
		/// One AppModule per entry whose extension is .dll, ignoring case, named by the entry's
		/// file name; other entries are dropped and a null codebase gives an empty list.
		/// </summary>
		[XmlIgnore]
		public List<AppModule> GetModules
		{
			get { 
				if(codebase == null)
					return new List<AppModule>();

				return (from x in codebase
						select new FileInfo(x) into f
						where string.Equals(f.Extension, ".dll", StringComparison.OrdinalIgnoreCase)
						select new AppModule { assemblyname = f.Name }).ToList(); }
			}
	}

	//----------------------------------------------------------------
	[System.Diagnostics.DebuggerDisplay("ArrangementEnum {EnumName}")]
	public class ArrangementEnum
	{
		[XmlAttribute]
		public string EnumName		{ get; set; }
		[XmlElement("Item")]
		public ArrangementEnumItem[] Items { get; set; }

		public bool Contains(string key)
		{
			return Items.Any(x => string.Equals(x.Name, key, StringComparison.OrdinalIgnoreCase));
		}
	}

	[System.Diagnostics.DebuggerDisplay("ArrangementEnumItem {Name} {Description}")]
	public class ArrangementEnumItem
	{
		[XmlAttribute]
		public string Name { get; set; }
		[XmlAttribute]
		public string Description { get; set; }
		[XmlAttribute]
		public string Required { get; set; }
		[XmlAttribute]
		public string Recommended { get; set; }

		public ArrangementEnumItem()
		{
		}

		public ArrangementEnumItem(AppEnum item)
		{
			Name        = item.Name;
			Description = item.Description;
			Recommended = item.attr.Recommended;
			Required    = item.attr.Required;
		}

		public override string ToString()
		{
			return Description;
		}
	}

	public class ArrangementEnums
	{
		[XmlElement("Enums")]
		public ArrangementEnum[] Enums;

		public ArrangementEnums()
		{
		}

		/// <summary>
		/// One ArrangementEnum per key in source order; with Facility.Enums as the source, each key
		/// appears only once.
		/// </summary>
		public ArrangementEnums(IEnumerable<KeyValuePair<string, AppEnum[]>> items)
		{
			Enums = (from f in items
					 select new ArrangementEnum
					 { EnumName = f.Key,
					   Items    = (from x in f.Value 
									select new ArrangementEnumItem(x)).ToArray()}).ToArray();
		}

		/// <summary>
		/// Unlike the node and switch lookups, a missing name or a null array yields a new empty
		/// ArrangementEnum, never null.
		/// </summary>
		public ArrangementEnum this[string key]
		{
			get
			{
				return Enums?.FirstOrDefault(x => string.Equals(x.EnumName,key, StringComparison.OrdinalIgnoreCase)) ?? new ArrangementEnum();
			}
		}
	}

	//----------------------------------------------------------------
	[XmlType("Node")]
	[System.Diagnostics.DebuggerDisplay("ArrangementNode {NodeType} {Category} {Description}")]
	public class ArrangementNode
	{
		[XmlAttribute]
		public string NodeType	  { get; set; }
		[XmlAttribute]
		public string Category	  { get; set; }
		[XmlAttribute]
		public string Description { get; set; }
		[XmlElement("Switch")]
		public ArrangementSwitch[] switches { get; set; }

		public ArrangementNode()
		{
		}

		public ArrangementNode(FacilityNode fn)
		{
			Category	= fn.Category;
			NodeType	= fn.NodeType;
			Description = fn.node.Description;
			switches	= (from d in fn.switches select new ArrangementSwitch(d)).ToArray();
		}
	}


	public class ArrangementNodes
	{
		[XmlElement("Node")]
		public ArrangementNode[] Nodes;

		public ArrangementNodes()
		{
		}

		public ArrangementNodes(IEnumerable<FacilityNode> fs)
		{
			Nodes = (from f in fs select new ArrangementNode(f)).ToArray();
		}

		public ArrangementNode this[string key]
		{
			get
			{
				return Nodes?.FirstOrDefault(x => string.Equals(x.NodeType, key, StringComparison.OrdinalIgnoreCase));
			}
		}
	}

	//----------------------------------------------------------------
	[XmlType("Switch")]
	[System.Diagnostics.DebuggerDisplay("ArrangementSwitch {Name} {Category} {DefaultValue}")]
	public class ArrangementSwitch
	{
		[XmlAttribute]
		public string Name			 { get; set; }
		[XmlAttribute]
		public string Category		 { get; set; }
		[XmlAttribute]
		public string DefaultValue	 { get; set; }
		[XmlAttribute]
		public string SwitchType	 { get; set; }
		[XmlAttribute]
		public bool Native           { get; set; }
		[XmlAttribute]
		public string Description    { get; set; }
		[XmlAttribute]
		public string EnumClass      { get; set; }
		public string[] EnumOptions { get; set; }

		public ArrangementSwitch()
		{
		}

		public ArrangementSwitch(FacilitySwitch fs)
		{
			Name			= fs.Name;
			Category		= fs.Category;
			Description         = fs.externalswitch.Description;
			Native              = fs.externalswitch.Native;
			DefaultValue        = fs.DefaultValue;
			EnumClass           = fs.externalswitch.EnumClass;
			EnumOptions         = fs.EnumOptions;
			SetType(fs.SwitchType);
		}

		/// <summary>
		/// Node switches carry no category, default value or Native flag, so those stay null or
		/// false.
		/// </summary>
		public ArrangementSwitch(FacilityNodeSwitch fns)
		{
			Name		= fns.name;
			Category	= null;
			Description	= fns.description;
			EnumClass   = fns.EnumClass;
			EnumOptions = fns.EnumItems;
			SetType(fns.MemberType);
		}

		/// <summary>
		/// An enum becomes "Enum=", or "Flags=" when marked with FlagsAttribute, followed by
		/// value:name pairs, so enum Mode { Off, On } gives "Enum=0:Off,1:On". GetNames and
		/// GetValues share value order, so Zip pairs each name with its own value; the values are
		/// unboxed as int.
		/// </summary>
		void SetType(Type SwitchType)
		{
			if (SwitchType.IsEnum)
			{
				string type = (SwitchType.GetCustomAttributes(typeof(FlagsAttribute), true).Length == 0 ? "Enum" : "Flags");
				string[] names = Enum.GetNames(SwitchType);
				Array values = Enum.GetValues(SwitchType);
				this.SwitchType = $"{type}={string.Join(",", names.Zip(values.Cast<int>(), (name, value) => $"{value}:{name}"))}";
			}
			else if (SwitchType.IsValueType || SwitchType == typeof(string) || SwitchType == typeof(string[]) || SwitchType.FullName == "System.Drawing.Image" || SwitchType.FullName == "System.Drawing.Brush")
			{
				// Stored as the full type name, e.g. "System.Int32"; the two drawing types are
				// matched by name. Any other type throws, and the exception leaves the constructor
				// and the collection being built.
				this.SwitchType = SwitchType.FullName;
			}
			else
				throw new NotSupportedException("Type " + SwitchType.FullName + " not supported");
		}

	}	
	public class ArrangementSwitches
	{
		[XmlElement("Switch")]
		public ArrangementSwitch[] Switches;

		public ArrangementSwitches()
		{
		}

		public ArrangementSwitches(IEnumerable<FacilitySwitch> fs)
		{
			Switches = (from f in fs select new ArrangementSwitch(f)).ToArray();
		}


		public ArrangementSwitch this[string key]
		{
			get
			{
				return Switches?.FirstOrDefault(x => string.Equals(x.Name, key, StringComparison.OrdinalIgnoreCase));
			}
		}
	}
}
