using System;
using Evdavik.Destiny;
using System.Collections;
using System.Collections.Generic;
using Evdavik.DynXML;

namespace Evdavik.Distribution
{

	public static class Distributions
	{
		private static readonly List<IDynXMLSpecification> m_specs;
		private static readonly Dictionary<string, DistributionFactory> m_Registered;

		static Distributions()
		{
			// Names match without regard to case, so "Dreieck" and "dreieck" are the same key and
			// a second Register of either throws.
			m_Registered = new Dictionary<string, DistributionFactory>(StringComparer.InvariantCultureIgnoreCase);
			m_specs = new List<IDynXMLSpecification>();
		}

		public static void Register(DistributionFactory d)
		{
			m_Registered.Add(d.Name, d);
			// Runs only after the name was accepted, so a duplicate name adds no spec; it also
			// needs CreateIllustration to work before CentralServices is set.
			m_specs.Add(new UniversalSpec(d.CreateIllustration().GetType()));
		}

		public static ICollection<DistributionFactory> Registered
		{
			get { return m_Registered.Values; }
		}

		public static IEnumerable<IDynXMLSpecification> XMLSpecifications
		{
			get { return m_specs; }
		}

		public static DistributionFactory Get(string name)
		{
			try
			{
				return m_Registered[name];
			}
			catch (Exception ex)
			{
				// Wraps the missing-key error and adds the name to the message.
				throw new InvalidOperationException("key = " + name, ex);
			}
		}

		/// <summary>
		/// Return <code>null</code> if the identified dsistribution is unknown.
		/// </summary>
		/// <param name="name"></param>
		/// <returns></returns>
		public static DistributionFactory GetSafe(string name)
		{
			if (name == null) return null;
			DistributionFactory ret;
			if (m_Registered.TryGetValue(name, out ret) == false)
				return null;
			else
				return ret;
		}


		public static void ClearDistributions()
		{
			// Only the name table is emptied; the XML specs list keeps every entry ever added.
			m_Registered.Clear();
		}
	}
}
