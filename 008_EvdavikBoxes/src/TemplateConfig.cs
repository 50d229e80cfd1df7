/*
 * Holds a template configuration read from XML: string tables with German, English and French
 * texts, data tables of JAData variable definitions, input forms and reports. Each named section
 * is read through an array property whose setter builds a fresh NamedObjectCollection.
 * CreateTemplates must run after loading. It creates or reuses one PropertyTemplate per data
 * table, adds a value template for each JAData entry and copies the entry's attributes through
 * ToTemplate. Each finished template is stored in Templates under the table name.
 */
using Evdavik.Aggr;
using Evdavik.Aggr.Tools;
using Evdavik.Algebra.Attributes;
using Evdavik.Properties;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Xml;
using System.Xml.Serialization;

namespace Evdavik.Boxes {

	public class StringElement {
		[XmlAttribute]
		public string name;

		[XmlAttribute("de")]
		public string langde;

		[XmlAttribute("en")]
		public string langen;

		[XmlAttribute("fr")]
		public string langfr;

		public string this[string attribute]
		{
			get
			{
				// Keys are field names: "langen" and "langfr" pick those texts, and any other key,
				// including "langde" or an unknown one, returns the German text.
				switch (attribute)
				{
					case "langen": return langen;
					case "langfr": return langfr;
					default: return langde;
				}
			}
		}
	}

	public class Stringtable {
		protected Dictionary<string, StringElement> m_table;

		public Stringtable()
		{
			m_table = new Dictionary<string, StringElement>(StringComparer.InvariantCultureIgnoreCase);
		}

		[XmlElement("StringElement")]
		public StringElement[] strings
		{
			get { StringElement[] result = new StringElement[m_table.Count]; m_table.Values.CopyTo(result, 0); return result; }
			set
			{
				m_table.Clear();
				if (value != null)
				{
					// A duplicate name, with case ignored, makes Add throw.
					foreach (StringElement se in value)
						m_table.Add(se.name, se);
				}
			}
		}

		/// <summary>
		/// A missing key throws KeyNotFoundException, unlike NamedObjectCollection, which returns
		/// null.
		/// </summary>
		public StringElement this[string key] { get { return m_table[key]; } }

	}


	public class JAData : StringElement {

		[XmlAttribute]
		public string format;

		[XmlAttribute]
		public string formula;

		[XmlAttribute]
		public string DefaultValue;

		[XmlAttribute]
		public string Minvalue;

		[XmlAttribute]
		public string Maxvalue;

		[XmlAttribute]
		public string DataType;

		[XmlAttribute]
		public string Enum;

		/// <summary>
		/// Collects every attribute not mapped to a field above; ToTemplate applies each one
		/// through the attribute register.
		/// </summary>
		[XmlAnyAttribute]
		public XmlAttribute[] attributes;

		public JAData()
		{}

		public void ToTemplate(PropertyValueTemplate pvt)
		{
			// A null template is ignored. The fixed fields are applied first and the extra
			// attributes after them; the French text is not copied.
			if (pvt != null)
			{
				pvt.SetAttribute(CultureAttributes.LangDeAttribute, this.langde);
				pvt.SetAttribute(CultureAttributes.LangEnAttribute, this.langen);
				pvt.DefaultValue = this.DefaultValue;
				pvt.SetAttribute(TemplateAttributes.MinValueAttribute, this.Minvalue);
				pvt.SetAttribute(TemplateAttributes.MaxValueAttribute, this.Maxvalue);
				pvt.SetAttribute(TemplateAttributes.FormatAttribute, this.format);
				pvt.SetAttribute(TemplateAttributes.EnumAttribute, this.Enum);
				if (attributes != null)
				{
					foreach (XmlAttribute att in attributes)
					{
						SetAttribute(pvt, att.Name, att.Value);
					}
				}
			}
		}

		private void SetAttribute(PropertyValueTemplate pvt, string key, string value)
		{
			// The key must be registered. For a Boolean attribute, only "true" in any case gives
			// true, so "1" or "yes" give false. String attributes are copied as they are, and any
			// other type code throws.
			AttrID<Prop> id = AttributeRegister<Prop>.KnownIDOf(key);
			if (id.IsValid)
			{
				if (id.tc == TypeCode.Boolean)
				{
					pvt.SetAttribute(id, string.Equals(value, "true", StringComparison.OrdinalIgnoreCase));
				}
				else if (id.tc == TypeCode.String)
				{
					pvt.SetAttribute(id, value);
				}
				else
				{
					throw new InvalidOperationException(string.Format("unknown attribute type {0} {1}={2}", id.tc, key, value));
				}
			}
			else
			{
				throw new InvalidOperationException("unknown attribute " + key + "=" + value);
			}
		}

	}

	public class Datatable : INamedObject {
		protected Dictionary<string, JAData> m_table;

		public Datatable()
		{
			m_table = new Dictionary<string, JAData>(StringComparer.InvariantCultureIgnoreCase);
		}

		/// <summary>
		/// Chains to this() so the dictionary exists before the data setter fills it.
		/// </summary>
		public Datatable(JAData[] data) : this()
		{
			this.data = data;
		}

		[XmlElement("JAData")]
		public JAData[] data
		{
			get { JAData[] result = new JAData[m_table.Count]; m_table.Values.CopyTo(result, 0); return result; }
			set
			{
				m_table.Clear();
				if (value != null)
				{
					foreach (JAData jad in value)
					{
						// Each name must be non-empty and may contain only letters, digits and
						// underscore, the same rule as InputBox.Lines.
						if (string.IsNullOrEmpty(jad.name))
						{
							throw new InvalidProgramException("JAData Line without name Attribute found");
						}
						string n = jad.name;
						for (int i = 0; i < n.Length; i++)
						{
							char c = n[i];
							if (!char.IsLetterOrDigit(c) && c != '_')
							{
								throw new InvalidOperationException(string.Format("JAData name=\"{0}\" ist kein gültiger VariablenName", jad.name));
							}
						}
						// The match is case-sensitive: "DateTime" gets an empty default replaced
						// by today's date, with a midnight time, in the invariant culture's
						// general format. Because of this the default depends on the load day, and
						// the JAData object itself is changed.
						if (jad.DataType == "DateTime" && string.IsNullOrEmpty(jad.DefaultValue))
						{
							jad.DefaultValue = DateTime.Today.ToString(DateTimeFormatInfo.InvariantInfo);
						}
						// A duplicate name, with case ignored, throws, and the entries read before
						// it stay in the table.
						m_table.Add(jad.name, jad);
					}
				}
			}
		}

		[XmlIgnore]
		public JAData this[string key] { get { return m_table[key]; } }

		protected string m_name;

		[XmlAttribute]
		public string name { get { return m_name; } set { m_name = value; } }
	}




	public class TreeEnumLevel {
		[XmlAttribute]
		public int index;

		[XmlAttribute]
		public string name;
	}

	public class TreeEnumItem {
		[XmlAttribute]
		public string id;

		[XmlAttribute]
		public string de;

		[XmlAttribute]
		public string en;

		/// <summary>
		/// Items nest recursively through this element, forming a tree.
		/// </summary>
		[XmlElement("item")]
		public TreeEnumItem[] childs;
	}

	public class TreeEnumType {

		[XmlElement("level")]
		public TreeEnumLevel[] Levels;

		[XmlElement("item")]
		public TreeEnumItem[] items;
	}

	public class TemplateConfig {

		[XmlIgnore]
		public NamedObjectCollection<Datatable> Data;

		[XmlElement("DataTable")]
		public Datatable[] m_data
		{
			// The getter returns a copy. The setter replaces the constructor's empty collection
			// with a new one filled from the XML array.
			get { return Data.items; } 
			set { Data = new NamedObjectCollection<Datatable>(); Data.items = value; } 
		}

		public Stringtable strings;
		
		[XmlIgnore]
		public NamedObjectCollection<InputForm> Input;

		[XmlElement("InputForm")]
		public InputForm[] m_input
		{
			get { return Input.items; }
			set { Input = new NamedObjectCollection<InputForm>(); Input.items = value; }
		}


		[XmlIgnore]
		public NamedObjectCollection<Report> Reports;

		[XmlElement("Report")]
		public Report[] m_report
		{
			get { return Reports.items; }
			set { Reports = new NamedObjectCollection<Report>(); Reports.items = value; }
		}

		[XmlIgnore]
		public Dictionary<string, PropertyTemplate> Templates;


		public TemplateConfig()
		{
			Templates = new Dictionary<string, PropertyTemplate>(StringComparer.InvariantCultureIgnoreCase);
			Data = new NamedObjectCollection<Datatable>();
			Input = new NamedObjectCollection<InputForm>();
			Reports = new NamedObjectCollection<Report>();
		}

		public void CreateTemplates(Func<IEnumerable<PropertyValueTemplate>> createextras)
		{
			PropertyTemplate pt;
			// Iterates over a copy of the tables, so Data can change without disturbing the loop.
			foreach (Datatable data in Data.items)
			{
				// Reusing an existing template lets repeated calls update it instead of
				// duplicating it. Values already present only have their attributes reapplied.
				if (Templates.ContainsKey(data.name))
					pt = Templates[data.name];
				else
				{
					pt = new PropertyTemplate(null);
					pt.Name = data.name;
				}

				foreach (JAData jad in data.data)
				{
					if (pt.GetTemplate(jad.name) == null)
					{
						PropertyValueTemplate pvt;

						// "string" gives a string value and "enum" a double. Any other non-empty
						// type name is looked up ignoring case, then retried with a "System."
						// prefix, then falls back to double; "Int32" fails the first lookup and is
						// found as System.Int32, while "Foo" ends up as double. An empty or null
						// DataType gives a double.
						if (string.Equals(jad.DataType, "string", StringComparison.OrdinalIgnoreCase))
						{
							pvt = new PropertyDataTemplate<string>(jad.name);
						}
						else if (string.Equals(jad.DataType, "enum", StringComparison.OrdinalIgnoreCase))
						{
							pvt = new PropertyDataTemplate<double>(jad.name);
						}
						else if (!string.IsNullOrEmpty(jad.DataType))
						{
							Type mytype = Type.GetType(jad.DataType, false, true);
							if (mytype == null)
								mytype = Type.GetType("System." + jad.DataType, false, true);
							if (mytype == null)
								mytype = typeof(double);
							pvt = PropertyDataTemplate.Create(jad.name, mytype);
						}
						else
						{
							pvt = new PropertyDataTemplate<double>(jad.name);
						}
						jad.ToTemplate(pvt);
						pt.AddValue(pvt);
					}
					else
						jad.ToTemplate(pt.GetTemplate(jad.name));
				}

				// Called once per data table, after that table's own values have been added.
				if (createextras != null)
					pt.AddValues(createextras());

				// Initialize runs after all values are added. Assigning through the indexer
				// replaces any earlier template stored under the same name.
				pt.Initialize();
				Templates[data.name] = pt;
			}

		}

	}

}
