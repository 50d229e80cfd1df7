/*
 * Keeps a style class's own values in a case-insensitive dictionary and resolves missing ones by
 * inheritance. The lookup tries the same-named class in each ancestor style sheet, then the style
 * of the owner's parent object, and finally a default that subclasses supply. Setting a value
 * stores or removes it and raises StyleChanged. Changes in the owner's parent style are relayed
 * through the same event, by subscribing whenever Owner or the owner's parent changes. A value
 * locked at an inherited source cannot be overwritten here.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Xml;
using System.Xml.Serialization;
namespace Evdavik.Styles
{
	/// <summary>
	/// Basis Klasse für die Styles
	/// </summary>
	[DebuggerDisplay("Style {ClassName}")]
	public abstract class BaseStyleClass : IStyleClass
	{
		/// <summary>
		/// Stored values keyed by style name through StyleComparer; the field stays null until the
		/// first value is stored, so readers here check for null first.
		/// </summary>
		protected Dictionary<Style,StyleValue> m_items;
		protected List<StyleClass> m_derivedClasses;
		protected string m_className;
		protected string m_label;
		protected IStyledObject m_owner;

		#region nested types
		/// <summary>
		/// Compares styles by key alone, ignoring case under the invariant culture, so "Color" and
		/// "color" reach the same entry.
		/// </summary>
		protected class StyleComparer : IEqualityComparer<Style>
		{
			#region IEqualityComparer<Style> Members

			public bool Equals(Style x, Style y)
			{
				return StringComparer.InvariantCultureIgnoreCase.Equals(
					x.key, y.key);
			}

			public int GetHashCode(Style obj)
			{
				return StringComparer.InvariantCultureIgnoreCase.GetHashCode(obj.key);
			}

			#endregion
		}

		#endregion

		#region IStyleClass Members

		public event StyleChangedHandler StyleChanged;
		/// <summary>
		/// Null here; StyleClass overrides it with the default of the matching style property.
		/// </summary>
		protected virtual object GetDefaultValue(Style s)
		{
			return null;
		}
		/// <summary>
		/// Re-raises a parent style's change as this class's event, with the parent kept as sender,
		/// because inherited values here may have changed.
		/// </summary>
		protected void OnParentStyleChanged(IStyleClass sender, Style prop)
		{
			if (StyleChanged != null)
				StyleChanged(sender, prop);
		}
		/// <summary>
		/// Overwrites entries with the same key and keeps the others, without raising StyleChanged.
		/// The StyleValue objects are shared by reference with the source, so a flag changed on one
		/// shows in both.
		/// </summary>
		public void CopyPropertiesFrom(StyleClass reft)
		{
			if (reft.m_items != null)
			{
				if (m_items == null)
					m_items = new Dictionary<Style,StyleValue>(new StyleComparer());
				foreach (var kvp in reft.m_items.Keys)
				{
					m_items[kvp] = reft.m_items[kvp];
				}
			}
		}
		/// <summary>
		/// Returns the stored value, else the inherited one, else a new unlocked, unhidden value
		/// that holds the default and is marked inherited; the result is never null.
		/// </summary>
		public StyleValue GetValue(Style key)
		{
			StyleValue sv;
			sv = StoredValue(key);
			if (sv != null)
				return sv;
			return InheritedOrDefaultValue(key);
		}
		/// <summary>
		/// Returns null when nothing in the chain stores the key. InheritedValue calls this on
		/// ancestors so that a default at one level does not hide a value stored further up.
		/// </summary>
		public StyleValue NonDefaultGetValue(Style key)
		{
			StyleValue sv;
			sv = StoredValue(key);
			if (sv != null)
				return sv;
			return InheritedValue(key);
		}
		protected StyleValue InheritedOrDefaultValue(Style key)
		{
			StyleValue sv;
			sv = InheritedValue(key);
			if (sv == null)
			{
				sv = new StyleValue { Value = GetDefaultValue(key), hidden = false, locked = false, inherited = true };
			}
			return sv;
		}

		/// <summary>
		/// Returns a shallow copy whose inherited flag reflects where the value was found. The
		/// flags can be changed freely, but Value is still the same object.
		/// </summary>
		public StyleValue GetExtendedValue(Style key)
		{
			StyleValue sv;
			sv = StoredValue(key);
			if (sv != null)
			{
				StyleValue _ret = sv.Clone();
				_ret.inherited = false;
				return _ret;
			}
			else
			{
				StyleValue _ret = InheritedOrDefaultValue(key).Clone();
				_ret.inherited = true;
				return _ret;
			}
		}
		object IStyleClass.this[Style key]
		{
			get
			{
				// Returns the bare object rather than a StyleValue, and ends at the default when
				// nothing in the chain stores the key.
				object style = StoredStyle(key);
				if (style != null)
					return style;
				return InheritedStyle(key);
			}
			set
			{
				// Wert wird im Basis-Style überschrieben
				// ist aber in der Vererbung gesichert -> Ausnahme
				StyleValue sv = InheritedValue(key);
				if ((sv != null) && (sv.locked))
					throw new InvalidOperationException(string.Format("Property {0} is not allowed to write. It's forced to inheritance", key.key));
				// Assigning null removes the local entry so the value is inherited again; the
				// event fires only when an entry was really removed.
				if (value == null)
				{
					if (m_items != null)
					{
						if (m_items.Remove(key))
						{
							if (StyleChanged != null)
								StyleChanged(this, key);
						}
					}
				}
				else
				{
					if (m_items == null)
						m_items = new Dictionary<Style, StyleValue>(5, new StyleComparer());
					StyleValue sval;
					// A value equal by object.Equals returns early without an event. An existing
					// entry keeps its flags, while a new entry starts with all flags cleared.
					if (m_items.TryGetValue(key,out sval))
					{
						// Compares the stored Value to the new value.
						if (Equals(sval.Value, value))
							return;
						sval.Value = value;
					}
					else
					{
						m_items.Add(key, new StyleValue { Value = value});
					}
					if (StyleChanged != null)
						StyleChanged(this, key);
				}
			}
		}
		public object this[Style key]
		{
			get { return ((IStyleClass)this)[key]; }
			set { ((IStyleClass)this)[key] = value; }
		}
		/// <summary>
		/// Applies each entry through the indexer, so lock checks and change events apply to it.
		/// The flags are copied only after the value is stored, since a null value removes the key
		/// and StoredValue then finds nothing. For example, {"Font": {Value=x, locked=true}} stores
		/// x and then marks it locked.
		/// </summary>
		public void StoreValues(IDictionary<string,StyleValue> values)
		{
			foreach (KeyValuePair<string,StyleValue> kvp in values)
			{
				Style s = new Style{key=kvp.Key};
				this[s] = kvp.Value?.Value;
				StyleValue sv = StoredValue(s);
				if ((sv != null) && (kvp.Value != null))
				{
					sv.locked = kvp.Value.locked;
					sv.hidden = kvp.Value.hidden;
				}
			}
        }

        /// <summary>
        /// Builds a new case-insensitive map that is empty when nothing is stored; its StyleValue
        /// objects are the stored ones, not copies.
        /// </summary>
        public IDictionary<string, StyleValue> StoredValues()
        {
            Dictionary<string, StyleValue> values = new Dictionary<string, StyleValue>(StringComparer.InvariantCultureIgnoreCase);
            if (m_items != null)
            {
                foreach (KeyValuePair<Style, StyleValue> kvp in m_items)
                {
                    values.Add(kvp.Key.key, kvp.Value);
                }
            }
            return values;
        }
		public object StoredStyle(Style key)
		{
			StyleValue value;
			if ((m_items != null) && (m_items.TryGetValue(key,out value)))
			{
				return value.Value;
			}
			return null;
		}
		public StyleValue StoredValue(Style key)
		{
			StyleValue value;
			if ((m_items != null) && (m_items.TryGetValue(key,out value)))
			{
				return value;
			}
			return null;
		}
        [XmlIgnore]
		public StyleClass[] DerivedClasses
		{
			// Returns a copy of the list, empty when unset, so changing the array leaves the class
			// untouched.
			get
			{
				if (m_derivedClasses == null)
					return new StyleClass[] { };
				return m_derivedClasses.ToArray();
			}
			// Replaces every entry; null leaves the list empty.
			set
			{
				if (m_derivedClasses == null)
					m_derivedClasses = new List<StyleClass>();
				else
					m_derivedClasses.Clear();
				if (value != null)
					m_derivedClasses.AddRange(value);
			}
		}
		/// <summary>
		/// StyleSheet calls this when it registers a derived class under this one.
		/// </summary>
		internal void AddDerivedClass(StyleClass newitem)
		{
			if (m_derivedClasses == null)
				m_derivedClasses = new List<StyleClass>();
			m_derivedClasses.Add(newitem);
		}
                [XmlAttribute("name")]
		public string ClassName
		{
			get { return m_className; }
			set { m_className = value; }
                }
                [XmlAttribute("label")]
                public string Label
                {
                    // An empty label reads back as the class name.
                    get { if (string.IsNullOrEmpty(m_label)) return m_className; else return m_label; }
                    set { m_label = value; }
                }
        [XmlIgnore]
		public IStyledObject Owner
		{
			get { return m_owner; }
			// Unsubscribes from the previous owner's ParentChanged and from its parent's style
			// before attaching to the new owner, so changes from an old parent are no longer
			// relayed. m_parent holds the parent that the later unsubscribe needs.
			set
			{
				if (m_owner != null)
				{
                    m_owner.ParentChanged -= m_owner_ParentChanged;
                    if (m_parent != null)
                    {
                        m_parent.GetStyle().StyleChanged -= OnParentStyleChanged;
                        m_parent = null;
                    }
				}
				m_owner = value;
				if (m_owner != null)
				{
                    m_owner.ParentChanged += m_owner_ParentChanged;
                    if (m_owner.GetParent() != null)
                    {
                        m_parent = m_owner.GetParent();
                        m_parent.GetStyle().StyleChanged += OnParentStyleChanged;
                    }
				}
			}
		}
		IStyledObject IStyleClass.Owner
		{
			get { return m_owner; }
		}
		#endregion
		#region methods
		IStyledObject m_parent = null;
		/// <summary>
		/// Moves the StyleChanged subscription from the old parent's style to the new parent's
		/// style when the owner's parent changes.
		/// </summary>
		private void m_owner_ParentChanged(IStyledObject sender)
		{
			if (m_parent != null)
			{
				m_parent.GetStyle().StyleChanged -= OnParentStyleChanged;
				m_parent = null;
			}
			m_parent = m_owner.GetParent();
			if (m_owner.GetParent() != null)
			{
				m_parent = m_owner.GetParent();
				m_parent.GetStyle().StyleChanged += OnParentStyleChanged;
			}
		}
		/// <summary>
		/// Sheet lookup starts at the parent of the owner's own sheet, because Parent is taken
		/// before indexing. For example, an owner in sheet S2 under S1 checks S1[ClassName] and
		/// then the parent object's style, which repeats the search from there. Returns null when
		/// Owner is unset or nothing stores the key.
		/// </summary>
		private StyleValue InheritedValue(Style key)
		{
			if (Owner == null)
				return null;
			if (!string.IsNullOrEmpty(ClassName))
			{
				IStyleSheet sheet = Owner.GetSheet();
				while (sheet != null)
				{
					sheet = sheet.Parent;
					if (sheet != null)
					{
						IStyleClass sc = sheet[ClassName];
						if (sc != null)
						{
							StyleValue s = sc.NonDefaultGetValue(key);
							if (s != null)
								return s;
						}
					}
				}
			}
			IStyledObject o = Owner.GetParent();
                        if (o == null)
                            return null;
			IStyleClass psc = o.GetStyle();
			if (psc != null)
				return psc.NonDefaultGetValue(key);
			return null;
		}
		/// <summary>
		/// Appends, in search order, every class that stores the key: this one, the same-named
		/// classes of the parent sheets, and then recursively the parent object's style.
		/// </summary>
		public void AllValues(Style key,List<IStyleClass> list)
		{
			if (StoredStyle(key) != null)
				list.Add(this);

			if (Owner == null)
				return;
			if (!string.IsNullOrEmpty(ClassName))
			{
				IStyleSheet sheet = Owner.GetSheet();
				while (sheet != null)
				{
					sheet = sheet.Parent;
					IStyleClass sc = (sheet == null) ? null : sheet[ClassName];
					if (sc != null)
					{
						if (sc.StoredStyle(key) != null)
							list.Add(sc);
					}

				}
			}
			IStyledObject o = Owner.GetParent();
			if (o == null)
				return;
			IStyleClass psc = o.GetStyle();
			if (psc != null)
				psc.AllValues(key,list);
		}
		/// <summary>
		/// Follows the same order as InheritedValue, but returns bare objects and falls back to
		/// GetDefaultValue instead of null. The parent style's indexer continues the lookup there,
		/// so the result can be that parent's default.
		/// </summary>
		private object InheritedStyle(Style key)
		{
			if (Owner == null)
				return GetDefaultValue(key);
			if (!string.IsNullOrEmpty(ClassName))
			{
				IStyleSheet sheet = Owner.GetSheet();
				while (sheet != null)
				{
					sheet = sheet.Parent;
					object sb = (sheet == null) ? null : sheet[ClassName]?.StoredStyle(key);
					if (sb != null)
						return sb;

				}
			}
			IStyleClass psc = Owner.GetParent()?.GetStyle();
			if (psc == null)
				return GetDefaultValue(key);
			return psc[key];
		}
		
		#endregion
	}
}
