using System;
using Evdavik.Destiny;
using System.Collections;
using System.Collections.Generic;
using Evdavik.DynXML;

namespace Evdavik.Distribution
{

	public class Distributions : IDistributions
	{
		private readonly List<IDynXMLSpecification> m_specs;
		private readonly Dictionary<string, DistributionFactory> m_Registered;

		public Distributions()
		{
			// Names match without regard to case, so "Dreieck" and "dreieck" are the same key and
			// a second Register of either throws.
			m_Registered = new Dictionary<string, DistributionFactory>(StringComparer.InvariantCultureIgnoreCase);
			m_specs = new List<IDynXMLSpecification>();
		}

		/// <summary>
		/// Registers one factory of each [Distribution] class found by the module loader.
		/// </summary>
		public Distributions(ICentralServiceProvider provider) : this()
		{
			var modules = provider.Get(Evdavik.AppComposition.Markup.AppSetup.LoadedModules);
			if (modules != null)
				foreach (var e in modules.GetEnumValues("Distributions"))
					if (e.CreateInstance() is DistributionFactory f)
					{
						f.CentralServices = provider;
						Register(f);
					}
		}

		public void Register(DistributionFactory d)
		{
			m_Registered.Add(d.Name, d);
			// Runs only after the name was accepted, so a duplicate name adds no spec; it also
			// needs CreateIllustration to work before CentralServices is set.
			m_specs.Add(new UniversalSpec(d.CreateIllustration().GetType()));
		}

		public ICollection<DistributionFactory> Registered
		{
			get { return m_Registered.Values; }
		}

		public IEnumerable<IDynXMLSpecification> XMLSpecifications
		{
			get { return m_specs; }
		}

		public DistributionFactory Get(string name)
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
		public DistributionFactory GetSafe(string name)
		{
			if (name == null) return null;
			DistributionFactory ret;
			if (m_Registered.TryGetValue(name, out ret) == false)
				return null;
			else
				return ret;
		}


		public void ClearDistributions()
		{
			// Both the name table and the XML specs list are emptied.
			m_Registered.Clear();
			m_specs.Clear();
		}
	}
}
