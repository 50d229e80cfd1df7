/*
 * Turns a list of debug item names into live accessors that read values from a running simulation,
 * and holds one row of those values. DebugItemTable collects the names. DebugItemAccessTable asks
 * each name for an accessor by prefix and then locks the table, so the name list cannot change
 * under the built accessors. DebugItemData keeps one object slot per accessor, addressed by
 * position or by name ignoring case. Each accessor's Start must run before its GetValue, since
 * Start resolves the lookup that GetValue reads through.
 */
using Evdavik.Algebra.Variables;
using Evdavik.Compiler;
using Evdavik.Destiny;
using Evdavik.Properties;
using Evdavik.Sim;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;

namespace Evdavik.Sim.Debugging
{
	#region DebugItemAccess
	/// <summary>
	/// Start resolves what an item reads once per action parameter, and GetValue reads it during
	/// the run. GetValueDirect reads from a property provider and does its own lookup through the
	/// provider's template. GetDescription gives optional text, and Type with Converter describe
	/// the value for display.
	/// </summary>
	public abstract class DebugItemAccess
	{
		public string Name { get; }
		public DebugItemAccess(string name)
		{
			Name = name;
		}

		public abstract void Start(ActionParameter ap);
		public abstract object GetValue(ActionParameter ap);
		public abstract object GetValueDirect(PropertyProvider pp);
		public abstract string GetDescription(PropertyProvider pp);
		public abstract Type Type { get; }
		public abstract System.ComponentModel.TypeConverter Converter { get; }
	}
	#endregion

	#region DebugItemProperty
	[DebuggerDisplay("DebugItemProperty {Name} Accessor={accessor!=null}")]
	public class DebugItemProperty : DebugItemAccess
	{
		/// <summary>
		/// One converter for double, shared by every instance.
		/// </summary>
		private static readonly System.ComponentModel.TypeConverter m_converter = System.ComponentModel.TypeDescriptor.GetConverter(typeof(double));
		public IPropertyAccessor<double> accessor { get; private set; }
		/// <summary>
		/// Set only by Start, and only when the source template reports a steady constant.
		/// </summary>
		private bool bIsConstant;
		private bool bShowConstant;
		private double constantValue;

		public DebugItemProperty(string name, bool bShowConstant) : base(name)
		{
			this.bShowConstant = bShowConstant;
			bIsConstant = false;
		}

		public override void Start(ActionParameter ap)
		{
			// The 'as' cast leaves the accessor null when the name has no double accessor, and
			// GetValue then returns null through '?.'.
			accessor = ap.SimTemplate.AccessorOf(Name) as IPropertyAccessor<double>;
			var pvt = ap.SimTemplate.SourceTemplate.GetTemplate(Name);
			// Without a source template, the item stays non-constant and is always shown.
			if (pvt != null)
				if (pvt.SteadyConstant())
				{ bIsConstant = true; constantValue = pvt.ConstantValue(); }
		}

		public override object GetValue(ActionParameter ap)
		{
			// Constant items are hidden (null) unless the table was built with bShowConstant.
			if (bIsConstant && !bShowConstant) return null;
			return accessor?[ap.simperiod];
		}

		public override object GetValueDirect(PropertyProvider pp)
		{
			if (bIsConstant && !bShowConstant) return null;
			// This relies on the constant flag from Start, so before Start every value is
			// returned.
			return (pp.Template.AccessorOf(Name) as IPropertyAccessor<double>)?[pp];
		}

		public override string GetDescription(PropertyProvider pp)
		{
			// A formula item is described by the C# text of its executable, or null if it has
			// none. A constant gives invariant text, so 0.5 becomes "Constant 0.5" under any
			// culture.
			var pvt = pp.Template.SourceTemplate.GetTemplate(Name) as PropertyFormulaTemplate;
			if (pvt != null) return pvt.Executable?.ToCSharpString();
			if (bIsConstant) return "Constant " + constantValue.ToString(System.Globalization.NumberFormatInfo.InvariantInfo);
			return null;
		}

		public override Type Type => typeof(double);
		public override System.ComponentModel.TypeConverter Converter => m_converter;
	}
	#endregion

	#region DebugItemSource
	[DebuggerDisplay("DebugItemSource {Name} Accessor={accessor!=null}")]
	public class DebugItemSource : DebugItemAccess
	{
		private static readonly System.ComponentModel.TypeConverter m_converter = System.ComponentModel.TypeDescriptor.GetConverter(typeof(double));
		public System.Reflection.FieldInfo accessor { get; private set; }

		public DebugItemSource(string name) : base(name)
		{
		}

		/// <summary>
		/// Name arrives without its "SRC_" prefix, so an item "SRC_Rate" looks up the public field
		/// "src_Rate" on the runtime type of simperiod. A missing field leaves accessor null, and
		/// GetValue returns null.
		/// </summary>
		public override void Start(ActionParameter ap)
		{
			var type = ap.simperiod.GetType();
			accessor = type.GetField("src_" + this.Name);
		}

		public override object GetValue(ActionParameter ap)
		{
			// The field's value must be a double value source, which is then evaluated with the
			// same action parameter.
			var src = accessor?.GetValue(ap.simperiod) as IValueSource<double>;
			return src?.GetValue(ap);
		}

		public override object GetValueDirect(PropertyProvider pp)
		{
			return (pp.Template.AccessorOf(Name) as IPropertyAccessor<double>)?[pp];
		}

		public override string GetDescription(PropertyProvider pp)
		{
			return null;
		}

		public override Type Type => typeof(double);
		public override System.ComponentModel.TypeConverter Converter => m_converter;
	}
	#endregion

	#region DebugItemMultiplier
	[DebuggerDisplay("DebugItemMultiplier {Name} Multiplier={MultiplierIndex}")]
	public class DebugItemMultiplier : DebugItemAccess
	{
		/// <summary>
		/// Stays -1 until Start resolves the multiplier's index.
		/// </summary>
		public int MultiplierIndex { get; private set; } = -1;
		private static readonly System.ComponentModel.TypeConverter m_converter = System.ComponentModel.TypeDescriptor.GetConverter(typeof(double));

		public DebugItemMultiplier(string name) : base(name)
		{
			// The prefix check ignores case, so "MULTIPLIER-x" is accepted.
			if (!Name.StartsWith("multiplier-", StringComparison.OrdinalIgnoreCase)) throw new InvalidOperationException();
		}

		public override void Start(ActionParameter ap)
		{
			// "Multiplier-" and "multiplier-" have the same 11 characters, so the cut works
			// whatever the case: "multiplier-Tax" yields "Tax".
			MultiplierIndex = ap.ml.SafeGetIndex(Name.Substring("Multiplier-".Length));
		}

		public override object GetValue(ActionParameter ap)
		{
			return ap.ml.Factor(MultiplierIndex);
		}

		public override object GetValueDirect(PropertyProvider pp)
		{
			return null;
		}

		public override string GetDescription(PropertyProvider pp)
		{
			return null;
		}

		public override Type Type => typeof(double);
		public override System.ComponentModel.TypeConverter Converter => m_converter;
	}
	#endregion

	#region DebugItemRandom
	[DebuggerDisplay("DebugItemRandom {Name} Dispenser={Dispenser}")]
	public class DebugItemRandom : DebugItemAccess
	{
		private static readonly System.ComponentModel.TypeConverter m_converter = System.ComponentModel.TypeDescriptor.GetConverter(typeof(double));
		public Int<Dispenser> Dispenser { get; }
		public DebugItemRandom(string name, Int<Dispenser> dispenser) : base(name)
		{
			Dispenser = dispenser;
			// Dispenser is stored before the check, but an invalid dispenser still makes the
			// constructor throw.
			if (!dispenser.IsValid) throw new InvalidOperationException();
		}

		/// <summary>
		/// Nothing to resolve, since the sample is read fresh from the current poll on each call.
		/// </summary>
		public override void Start(ActionParameter ap)
		{
		}

		public override object GetValue(ActionParameter ap)
		{
			// A value is given only for alternative 0 and only when the dispenser's sample is a
			// double sampler. Anything else yields null.
			if (ap.alternative == 0)
				if (ap.CurrentPoll.RandomSample[Dispenser] is IDoubleSampler s) return s.number;
			return null;
		}

		public override object GetValueDirect(PropertyProvider pp)
		{
			return null;
		}

		public override string GetDescription(PropertyProvider pp)
		{
			return null;
		}

		public override Type Type => typeof(double);
		public override System.ComponentModel.TypeConverter Converter => m_converter;
	}
	#endregion

	#region DebugItemAccessTable
	public class DebugItemAccessTable
	{
		private DebugItemAccess[] items;
		public DebugItemAccessTable(DebugItemTable table, bool bShowConstant)
		{
			// One accessor per name, in table order, so index i here matches index i of the table.
			// Locking afterwards makes any later Add or Insert throw.
			items = table.List.Select(x => x.GetAccessor(bShowConstant)).ToArray();
			table.Lock();
		}

		public DebugItemAccess this[int index] => items[index];
		public int Count => items.Length;
	}
	#endregion

	#region DebugItemData
	public class DebugItemData
	{
		private DebugItemAccessTable m_definitions;
		private Dictionary<string, int> position;
		private object[] m_data;

		public DebugItemData(DebugItemAccessTable def)
		{
			m_definitions = def;
			// Names are matched ignoring case. Two names that differ only in case make Add throw
			// while the row is built.
			position = new Dictionary<string, int>(StringComparer.InvariantCultureIgnoreCase);
			m_data = new object[def.Count];
			for (int i = 0; i < def.Count; i++)
				position.Add(def[i].Name, i);
		}

		public object this[int index] { get => m_data[index]; set => m_data[index] = value; }
		/// <summary>
		/// An unknown name throws KeyNotFoundException; IndexOf returns -1 instead.
		/// </summary>
		public object this[string name] { get => m_data[position[name]]; set => m_data[position[name]] = value; }

		/// <summary>
		/// Empties every slot but keeps the row's size and name positions.
		/// </summary>
		public void Clear()
		{
			for (int i = 0; i < m_data.Length; i++)
				m_data[i] = null;
		}

		/// <summary>
		/// The backing array itself, so writes through it change this row.
		/// </summary>
		public object[] InternalData => m_data;
		/// <summary>Column of the item with that name, -1 when the table has none (084 SplittedLoop).</summary>
		public int IndexOf(string name) => position.TryGetValue(name, out var i) ? i : -1;
	}
	#endregion

	#region DebugItem
	[DebuggerDisplay("DebugItem {Name}")]
	public class DebugItemName
	{
		public string Name { get; }
		public DebugItemName(string name) { Name = name; }
		public string Title => Name;

		/// <summary>
		/// Prefixes are checked in order. "RND_" and "SRC_" must match case exactly, "multiplier-"
		/// may be any case, and any other name becomes a property item.
		/// </summary>
		public DebugItemAccess GetAccessor(bool bShowConstant)
		{
			if (Name.StartsWith("RND_"))
			{
				var i = Name.IndexOf('#');
				// A name such as "RND_x#3" selects dispenser 3 and keeps its full name. Without a
				// '#' the name is rejected.
				if (i <= 0) throw new InvalidOperationException();
				// int.Parse throws if the text after '#' is not an integer.
				var dispensernr = int.Parse(Name.Substring(i + 1));
				return new DebugItemRandom(this.Name, new Int<Dispenser>(dispensernr));
			}
			// The prefix is stripped, so the source item looks up the bare name.
			if (Name.StartsWith("SRC_")) return new DebugItemSource(Name.Substring("SRC_".Length));
			if (Name.ToLower().StartsWith("multiplier-")) return new DebugItemMultiplier(Name);
			return new DebugItemProperty(Name, bShowConstant);
		}
	}
	#endregion

	#region DebugItemTable
	/// <summary>
	/// Names are kept in order with a cached title array, which every change rebuilds until the
	/// table is locked.
	/// </summary>
	public class DebugItemTable
	{
		List<DebugItemName> items;
		string[] m_titles;
		bool m_locked;

		public DebugItemTable()
		{
			items = new List<DebugItemName>();
			m_locked = false;
			// The title array is built even for an empty table, so Titles() never returns null.
			UpdateTitles();
		}

		public DebugItemTable(string[] items)
			: this()
		{
			this.items.AddRange(items.Select(x => new DebugItemName(x)));
			UpdateTitles();
		}

		/// <summary>
		/// Locking is one-way; nothing shown here unlocks.
		/// </summary>
		internal void Lock()
		{
			m_locked = true;
		}

		public DebugItemName this[int index] => items[index];
		public int Count => items.Count;
		public IEnumerable<DebugItemName> List => items;

		public void Insert(int index, string name)
		{
			if (m_locked) throw new InvalidOperationException("Locked Debug Table");
			items.Insert(index, new DebugItemName(name));
			UpdateTitles();
		}

		public void Add(string name)
		{
			if (m_locked) throw new InvalidOperationException("Locked Debug Table");
			items.Add(new DebugItemName(name));
			UpdateTitles();
		}

		public int IndexOf(string name)
		{
			// Returns the first name equal to the given one ignoring case, or -1.
			return items.FindIndex(x => string.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase));
		}

		private void UpdateTitles()
		{
			// A second guard, so titles cannot be rebuilt after locking.
			if (m_locked) throw new InvalidOperationException("Locked Debug Table");
			m_titles = items.Select(x => x.Title).ToArray();
		}

		/// <summary>
		/// Returns the cached array itself. Each change makes a new array, so an earlier result
		/// keeps the old titles.
		/// </summary>
		public string[] Titles() { return m_titles; }
	}
	#endregion
}
