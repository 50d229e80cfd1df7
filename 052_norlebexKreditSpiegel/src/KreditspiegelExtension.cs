using System;
using Evdavik;
using Evdavik.Aggr;
using Evdavik.Documents;
using Evdavik.Infrastructure.Attributes;

namespace norlebex.KreditSpiegel
{
	/// <summary>
	/// Names a further credit inventory an extension adds to the document (member key and title),
	/// e.g. the optional credit mirror of the financial navigator.
	/// </summary>
	[AttributeUsage(AttributeTargets.Class, AllowMultiple = true)]
	public class KreditspiegelAttribute : Attribute
	{
		public KreditspiegelAttribute(string member, string title = null) { Member = member; Title = title ?? member; }
		public string Member { get; }
		public string Title { get; }
	}

	/// <summary>
	/// The credit mirror: the credits (NORLEBEX.Kredite), the overdraft parameters, the currency
	/// hedges, the order of the credits and the maximum of liquid funds computed from the
	/// overdraft parameters. Cannot be loaded together with the complex credit line.
	/// </summary>
	[ExtensionAttribute("Kreditspiegel", "Kreditspiegel")]
	public class KreditspiegelExtension : Extension
	{
		public KreditspiegelExtension()
		{
			m_DisplayName = "Kreditspiegel";

			AddSpecification(KS.Kredite.DefaultSpecification("Kreditspiegel"));
			AddSpecification(KS.DispoParameter.DefaultSpecification("Dispoparameter"));
			AddSpecification(KS.Waehrungsabsicherungen.DefaultSpecification("Waehrungsabsicherungen"));
			AddSpecification(KS.KreditePriorities.DefaultSpecification("KreditePriorities"));
			AddSpecification(new CachedComputedMemberSpecification<double, DispoMaxLimitComputation>(KS.MaxLimit));
		}

		public override object CreateDataObject(IWritableDocument doc, IDocumentMemberSpecification m)
		{
			if (doc.Member.ContainsKey(KS.KreditrahmenParameter.ID))
				throw new InvalidOperationException("Komplexer Kreditrahmen und Kreditspiegel darf nicht gleichzeitig geladen werden");
			return base.CreateDataObject(doc, m);
		}
	}
}
