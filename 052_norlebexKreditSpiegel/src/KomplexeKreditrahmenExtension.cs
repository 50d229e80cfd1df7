/*
 * Declares the complex credit-line extension. Its constructor registers a default specification
 * for the credit-line parameters and two cached computed members: the illiquidity object built by
 * IlliquiditaetKRComputation and the maximum limit built by KreditMaxLimitComputation. Data
 * objects are created by the base class, but only after checking that the Kreditspiegel's dispo
 * parameters are absent.
 */
using System;
using System.Resources;
using System.Windows.Forms;
using System.Xml.Serialization;

using Evdavik;
using Evdavik.Aggr;
using static Evdavik.Aggr.BuendelManager;
// using Evdavik.Aggr.Option;
using Evdavik.Basics;
using static Evdavik.Central;
using Evdavik.Documents;
using Evdavik.Elements.Chart;
using Evdavik.Elements.Table;
using Evdavik.Nodes;
using Evdavik.Properties;
using Evdavik.Render;
// using Evdavik.Semantics;
using Evdavik.Services;
// using Evdavik.Summary;
using Evdavik.Infrastructure;
using Evdavik.Infrastructure.Attributes;
// using Evdavik.Setup;
using Evdavik.Sim;
using Evdavik.Sim.Conditions;
// using Evdavik.Sim.Conditions.ManyToOne;
// using Evdavik.Sim.Kaskaden;
using static Evdavik.Sim.Findings;
using Evdavik.TimeSeries;

using teldarel.data;
using norlebex.Divers;
using norlebex.Risikofaktor;
using static norlebex.Risikofaktor.RF;
// using Evdavik.Expression.AST;
// using Evdavik.Expression.Parsing;
using norlebex.KreditSpiegel;
using RF=norlebex.Risikofaktor.RF;
using JA=teldarel.data.JA;

namespace norlebex.KreditSpiegel
{
	[ExtensionAttribute("KxKreditrahmen", "Komplexer Kreditrahmen")]
	public class KomplexeKreditrahmenExtension : Extension
	{
		public KomplexeKreditrahmenExtension()
		{
			m_DisplayName = "Komplexer Kreditrahmen";

			AddSpecification(KS.KreditrahmenParameter.DefaultSpecification("Kreditrahmenparameter"));
			AddSpecification(new CachedComputedMemberSpecification<AbstractIllquiditaet, IlliquiditaetKRComputation>(KS.Illiquiditaet));
			AddSpecification(new CachedComputedMemberSpecification<double, KreditMaxLimitComputation>(KS.MaxLimit));
		}

		public override object CreateDataObject(IWritableDocument doc, IDocumentMemberSpecification m)
		{
			// The check uses the member key of DispoParameter; the exception text states that both
			// must not be loaded together.
			if (doc.Member.ContainsKey(KS.DispoParameter.ID))
				throw new InvalidOperationException("Komplexer Kreditrahmen und Kreditspiegel darf nicht gleichzeitig geladen werden");
			return base.CreateDataObject(doc, m);
		}
	}
}
