/*
 * Registers an extension that adds two cached computed members, both yielding a
 * MehrjahresFinanzrating built from the current GewichteFinanzrating instance and the same rating
 * constants. One rates the latest actual annual accounts; the other rates the first plan account,
 * with measure modifications applied when the document holds them. Each computation reads its
 * inputs through fields set in SetDocument, so SetDocument must run before Compute.
 */
namespace norlebex.uprofil
{
	using Evdavik;
	using static Evdavik.Central;
	using Evdavik.Nodes;
	using Evdavik.Services;
	using Evdavik.Documents;
	using Evdavik.Infrastructure.Attributes;

	using teldarel.data;
	using teldarel.MJPlanung;
	using Evdavik.Aggr;

	[Extension("Finanzrating", "Finanzrating")]
	public class FRExtension : Extension
	{
		public FRExtension()
		{
			m_DisplayName = "finanzrating";
			// Both members share the result type and differ only in the computation class that
			// fills them and the UP member name they are registered under.
			AddSpecification(new CachedComputedMemberSpecification<MehrjahresFinanzrating,FinanzkennzahlenComputation>(UP.Finanzkennzahlen.Name));
			AddSpecification(new CachedComputedMemberSpecification<MehrjahresFinanzrating,FinanzkennzahlenPlanungComputation>(UP.FinanzkennzahlenPlanung.Name));
		}
	}

	public class FinanzkennzahlenComputation : IComputedMember<MehrjahresFinanzrating>
	{
		/// <summary>
		/// Null until SetDocument is called; Finanzkennzahlen dereferences it, so calling Compute
		/// first throws.
		/// </summary>
		private IDocument doc;

		public FinanzkennzahlenComputation() : base()
		{
		}

		public MehrjahresFinanzrating Finanzkennzahlen()
		{
			// Only the last entry of the actual accounts, as returned by letzter(), is rated.
			return new MehrjahresFinanzrating(GewichteFinanzrating.CurrentInstance, doc.IstJahresabschluesse().letzter(), teldarel.MJPlanung.FinanzratingFunction.rconstants.fkr());
		}

		public void SetDocument(IDocument doc)
		{
			this.doc = doc;
		}

		MehrjahresFinanzrating IComputedMember<MehrjahresFinanzrating>.Compute()
		{
			return Finanzkennzahlen();
		}
	}

	public class FinanzkennzahlenPlanungComputation : IComputedMember<MehrjahresFinanzrating>
	{
		private FastWrap<Jahresabschluesse> plan;
		private FastWrap<IPeriodModification> zinssatz;
		private FastWrap<IPeriodModification> massnahmen;
		private FastWrap<IPeriodModification> restwerte;
		private FastWrap<IPeriodModification> normalizer;

		public FinanzkennzahlenPlanungComputation() : base()
		{
		}

		public MehrjahresFinanzrating Finanzkennzahlen()
		{
			// The first plan account is the default result and is rated unchanged when no measures
			// modification exists.
			Jahresabschluss modifiedplanung = plan.Content[0];

			// The measures modification gates the whole block: interest rate, residual costs or
			// normalizer present on their own are not applied.
			if (massnahmen?.Content != null)
			{
				var ml = new ModificationList(Central.Instance.Translator()["SichereMassnahmen"]);

				if (zinssatz?.Content != null)
				{
					ml.Add(zinssatz.Content);
				}

				ml.Add(massnahmen.Content);

				if (restwerte?.Content != null)
				{
					// List order is interest rate, measures, residual costs and then normalizer.
					// Only residual costs are added with the two extra zero arguments.
					ml.Add(restwerte.Content, 0, 0);
				}

				if (normalizer?.Content != null)
				{
					ml.Add(normalizer.Content);
				}

				// The list is applied to the Alternative of a JAAlternativeManager built on the
				// plan account, not to the object taken from plan.Content.
				modifiedplanung = new JAAlternativeManager(modifiedplanung).Alternative;
				ml.Apply(modifiedplanung);
			}

			return new MehrjahresFinanzrating(GewichteFinanzrating.CurrentInstance, modifiedplanung, teldarel.MJPlanung.FinanzratingFunction.rconstants.fkr());
		}

		public void SetDocument(IDocument doc)
		{
			this.plan				= JA.PLANJAHRESABSCHLUESSE.Wrap(doc);
			// CreateIfPresent can leave these fields null, which is why the ?. checks are used
			// above.
			this.zinssatz		= FastWrap<IPeriodModification>.CreateIfPresent(doc, norlebex.Massnahmen.MN.MASSNAHMENZINSSATZ.Name);
			this.massnahmen		= FastWrap<IPeriodModification>.CreateIfPresent(doc, norlebex.Massnahmen.MN.MASSNAHMENMODIFIKATION.Name);
			this.restwerte 		= FastWrap<IPeriodModification>.CreateIfPresent(doc, norlebex.Massnahmen.MN.MASSNAHMENRESTKOSTEN.Name);
			this.normalizer		= FastWrap<IPeriodModification>.CreateIfPresent(doc, norlebex.Massnahmen.MN.MASSNAHMENNORMALIZER.Name);
		}

		MehrjahresFinanzrating IComputedMember<MehrjahresFinanzrating>.Compute()
		{
			return Finanzkennzahlen();
		}
	}
}
