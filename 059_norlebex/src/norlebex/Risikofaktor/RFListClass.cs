/*
 * Loads risk-factor definitions from XML and exposes them as definition sets looked up by ID.
 * RFList turns each unknown child element into a system RFDef, checks IDs and labels for
 * duplicates, and publishes the list through TSSetup.SysDefinitions. RFDefinitions joins those
 * system definitions with an open document's user-defined factors. RFSzenarioDefinitions wraps a
 * given pair of factors and definitions. Both keep the definitions in order for All and look IDs
 * up ignoring case, while RFInputLines turns each definition into a planning input line.
 */
using Evdavik;
using Evdavik.Documents;
using Evdavik.Fluctuation;
using Evdavik.Services;
using Evdavik.TimeSeries;
using Evdavik.TimeSeries.Data;
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Xml;

namespace norlebex.Risikofaktor
{
	using Risikofaktor = Evdavik.TimeSeries.Risikofaktor;

	/// <summary>
	/// as RF container for XML value binder
	/// </summary>
	public class RFList
	{
		/// <summary>
		/// Each assignment of _elements_ appends one entry per element and then revalidates the
		/// whole list.
		/// </summary>
		private BindingList<RFDef> m_sysdefined;
		public RFList()
		{
			m_sysdefined = new BindingList<RFDef>();
		}

		/// <summary>
		/// The getter yields null, so the serializer only reads these elements and writes none
		/// back.
		/// </summary>
		[System.Xml.Serialization.XmlAnyElement]
		public XmlElement[] _elements_
		{
			get => null;
			set
			{
				foreach (var e in value)
				{
					// Each unknown element is renamed to RFDef with its own element name kept as
					// the group attribute. Only the opening and closing tags of the root are renamed.
					var h = (Evdavik.TimeSeries.RFDef)
						Evdavik.Documents.XmlConverter.XMLRootToObject(
							RenameRoot(e)
							, typeof(Evdavik.TimeSeries.RFDef));

					m_sysdefined.Add(h);
				}
				Validate();
			}
		}

		private static string RenameRoot(XmlElement e)
		{
			// Drops the opening '<' and the element name. For <Zins id="a">..</Zins> the body
			// becomes ' id="a">..</Zins>', its closing tag is swapped for </RFDef>, and the result
			// is <RFDef group="Zins"  id="a">..</RFDef>. A self-closing element has no closing tag
			// to swap and stays self-closing.
			var body = e.OuterXml.Substring(e.Name.Length + 1);
			var close = "</" + e.Name + ">";
			if (body.EndsWith(close, StringComparison.Ordinal))
				body = body.Substring(0, body.Length - close.Length) + "</RFDef>";
			return string.Format("<RFDef group=\"{0}\" ", e.Name) + body;
		}

        [System.Xml.Serialization.XmlIgnore]
        public IEnumerable<Evdavik.TimeSeries.RFDef> AllSystemdefined
        {
            get { return m_sysdefined; }
        }

		private void Validate()
		{
			// The system definitions are published first, and the two duplicate checks below then
			// run over the same list.
			Evdavik.TimeSeries.TSSetup._Definitions = ()=>RFSetup.CurrentDefinitions;
			Evdavik.TimeSeries.TSSetup.SysDefinitions = new RFSysDefinitions(m_sysdefined);

			// Groups by ID and collects the keys that occur more than once. For IDs a, b, a the
			// message lists a. The label check below works the same way.
			if ((from x in m_sysdefined group x by x.ID into g select g).Where(y => y.Count() > 1).Select(y => y.Key).ToArray().Count() > 0)
			{
				throw new InvalidConstraintException(string.Format("Doppelter Risikofaktor-ID = {0}",
					string.Join(",", (from x in m_sysdefined group x by x.ID into g select g).Where(y => y.Count() > 1).Select(y => y.Key).ToArray()))
					);
			}

			if ((from x in m_sysdefined group x by x.label into g select g).Where(y => y.Count() > 1).Select(y => y.Key).ToArray().Count() > 0)
			{
				throw new InvalidConstraintException(string.Format("Doppelter Risikofaktor-Label = {0}",
					string.Join(",", (from x in m_sysdefined group x by x.label into g select g).Where(y => y.Count() > 1).Select(y => y.Key).ToArray()))
					);
			}

		}

		[Obsolete]
		static Risikofaktor[] faktoren()
		{
			return Central.Instance.CurrentDocumentInformation().Document.RisikofaktorenInventar().CurrentSzenario.faktoren;
		}
	}

	public static class RFSetupExensions
	{
		/// <summary>
		/// Yields one line per definition in rfdef.All order, named Plan_ plus the ID (ID X1 gives
		/// Plan_X1), with negative values disallowed.
		/// </summary>
		public static IEnumerable<teldarel.data.JAConfig.InputLine> RFInputLines(this RFDefinitions rfdef)
		{
			List<teldarel.data.JAConfig.InputLine> lines = new List<teldarel.data.JAConfig.InputLine>();
			Func<string, teldarel.data.JAConfig.InputLine> NewLine = (member) =>
				new teldarel.data.JAConfig.InputLine()
				{
					membername = member,
					label = "{0}",
					allownegative = false,
					_MinValue = "0.01",
					_MaxValue = "10"
				};

			// Every line starts from the 0.01 to 10 defaults, but both bounds are then replaced by
			// the definition's MinValue and MaxValue in invariant format, or null when it has none.
			foreach (var rf in rfdef.All)
			{
				var newline = NewLine("Plan_" + rf.ID);
				// Invariant format keeps the decimal point, so 0.5 is written as 0.5 whatever the
				// current culture.
				newline._MinValue = rf.MinValue?.ToString(System.Globalization.NumberFormatInfo.InvariantInfo);
				newline._MaxValue = rf.MaxValue?.ToString(System.Globalization.NumberFormatInfo.InvariantInfo);
				lines.Add(newline);
			}
			return lines;
		}
	}

	/// <summary>
	/// Definition set for one document: the system definitions followed by the document's
	/// user-defined factors.
	/// </summary>
	public class RFDefinitions : _RFDefinitions, ITSDefinitions
	{
		readonly List<ITSDef> m_orderedlist = null;
		readonly Dictionary<string, ITSDef> m_dict = null;
		readonly IReadonlyDoc m_doc = null;
		Risikofaktor[] m_faktoren = null;

		public RFDefinitions(IReadonlyDoc doc)
		{
			if  (doc == null)
				throw new ArgumentNullException("doc");

			// System definitions come first, so All lists them before any user-defined factor.
			var enumerable = TSSetup.SysDefinitions.All;
			if (doc.Member.ContainsKey(RF.UDF.ID))
				enumerable = enumerable.Concat(doc.RFUserdefined().udfaktoren.Where(x => !string.IsNullOrEmpty(x.ID))); // a new row without an ID is no factor yet
			m_orderedlist = enumerable.ToList();
			// ToDictionary throws if two IDs match when case is ignored, such as abc and ABC,
			// whether both are system definitions or one is user-defined.
			m_dict = m_orderedlist.ToDictionary(x => x.ID, StringComparer.OrdinalIgnoreCase);
			m_doc = doc;
		}

		public override IEnumerable<ITSDef> All
		{
			get { return m_orderedlist; }
		}

		public override Risikofaktor[] Faktoren
		{
			get
			{
				// The factors are read and checked on first access and then reused, so this
				// instance does not see later changes to the document's current scenario.
				if (m_faktoren == null)
				{
					m_faktoren = m_doc.RisikofaktorenInventar().CurrentSzenario.faktoren.ToArray();
					foreach (var x in m_faktoren)
						if (!m_dict.ContainsKey(x.id)) throw new InvalidOperationException("faktor " + x.id + " exists without definition)");
				}
				return m_faktoren;
			}
		}

		public override ITSDef this[string rfid]
		{
			get
			{
				// An unknown ID throws KeyNotFoundException, so test with Contains first. Case is
				// ignored.
				return m_dict[rfid];
			}
		}

		public override bool Contains(string rfid)
		{
			return m_dict.ContainsKey(rfid);
		}
	}

	/// <summary>
	/// Definition set built from an explicit factor array and its definitions, checked against each
	/// other when it is built.
	/// </summary>
	public class RFSzenarioDefinitions : _RFDefinitions, ITSDefinitions
	{
		readonly List<ITSDef> m_orderedlist = null;
		readonly Dictionary<string, ITSDef> m_dict = null;
		Risikofaktor[] m_faktoren = null;

		public RFSzenarioDefinitions(IEnumerable<Risikofaktor> faktoren, IEnumerable<ITSDef> definitions)
		{
			m_orderedlist = definitions.ToList();
			m_dict = m_orderedlist.ToDictionary(x => x.ID, StringComparer.OrdinalIgnoreCase);
			m_faktoren = faktoren.ToArray();
			// Each factor needs a definition and the two counts must agree. With 3 definitions and
			// 2 factors the loop passes but the count check throws.
			foreach (var x in m_faktoren)
				if (!m_dict.ContainsKey(x.id)) throw new InvalidOperationException("definition for Faktor " + x.id + " missing");
			if (m_faktoren.Length != m_orderedlist.Count)
				throw new InvalidOperationException("szenario definitions not matching risikofaktors");
		}

		public override IEnumerable<ITSDef> All
		{
			get { return m_orderedlist; }
		}

		public override Risikofaktor[] Faktoren
		{
			get { return m_faktoren; }
		}

		public override ITSDef this[string rfid]
		{
			get
			{
				return m_dict[rfid];
			}
		}

		public override bool Contains(string rfid)
		{
			return m_dict.ContainsKey(rfid);
		}
	}
}
