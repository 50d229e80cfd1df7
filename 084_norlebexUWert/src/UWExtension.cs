/*
 * Registers in its constructor the document members this extension adds: two parameter blocks that
 * merge by overwrite, the measures inventory with its own merger, several cached computed members
 * built from that inventory, an alternative-naming member, a results member and a result-label
 * factory. Each computed member's SetDocument binds FastWrap handles to document members, and its
 * Compute builds a new object from their current Content, so SetDocument has to run before
 * Compute. CheckInitialConfig adds the normalizer member once the template can be queried. The
 * static cash property reads and writes a workspace setting, and the constructor defines that
 * setting with a default of 1 when it has no value. MassnahmenMerger combines measures inventories
 * for Replace and AddInto and throws for any other option.
 */
using System;
using System.Linq;
using Evdavik;
using Evdavik.Services;
using Evdavik.Infrastructure.Attributes;
using Evdavik.Aggr;
using Evdavik.GlobalRes;
using Evdavik.Formatting;
using teldarel.data;
using norlebex.Massnahmen;
// using Evdavik.ParSim;
using Evdavik.Documents;
using Evdavik.Collections;
using Evdavik.Properties;

namespace norlebex.UWert
{
    [Extension("UWert","Unternehmenswert")]
    public class UWExtension : Evdavik.Documents.Extension
    {
        public UWExtension()
        {
            AddSpecification( VC.UWPARAMETER.DefaultSpecification("UWParameter",new DefaultOverwriteMerger(VC.UWPARAMETER,"Unternehmenswertparameter")));
            // The growth block's merger also receives the parameter block's ID as a string, so
            // this specification refers to the one registered just above by that ID.
            AddSpecification( VC.WACHSTUM.DefaultSpecification("Wachstum",new DefaultOverwriteMerger(VC.WACHSTUM,"Wachstumsparameter",(string)VC.UWPARAMETER)));

            // The inventory uses MassnahmenMerger instead of a default overwrite merger, so
            // AddInto appends measures rather than replacing the whole inventory.
            AddSpecification( MN.MASSNAHMEN.DefaultSpecification("Massnahmeinventar",new MassnahmenMerger()));
            // The sum and the three period modifications below are each wrapped in a cached
            // computed specification, and all of them derive from the same measures inventory.
            AddSpecification( new CachedComputedMemberSpecification<PropertyProvider,Massnahmensumme>(MN.MASSNAHMENSUMME));
            AddSpecification( new CachedComputedMemberSpecification<IPeriodModification,MassnahmenModifikationMember>(MN.MASSNAHMENMODIFIKATION));
            AddSpecification( new CachedComputedMemberSpecification<IPeriodModification,MassnahmenRestkostenMember>(MN.MASSNAHMENRESTKOSTEN));
            AddSpecification( new CachedComputedMemberSpecification<IPeriodModification,MassnahmenZinssatzMember>(MN.MASSNAHMENZINSSATZ));
          
            // The definition is added only when no value exists yet under the cash ID, so building
            // the extension again does not register it a second time; its default is cashdefault
            // (1).
            if (!Central.Instance.Settings().HasValue((string)VC.cash.ID))
                (Central.Instance.Get(My.SettingsRegister)).AddDefinition(new UserSettingsDefinition<double>((string)VC.cash.ID, SettingsScope.Workspace, cashdefault));
			AddSpecification( new CachedComputedMemberSpecification<IAlternativeLabel,AlternativeNamingUwert>(AlternativeNamingDefault.AlternativeNamingMember));

            AddSpecification(new MemberSpecification<object>(VC.UWRESULTS));

            (Central.Instance).Get(ResultLabelRegistry.Key).Add((doc,owner)=>new EndwertPreisNamer(owner),false);


        }

        /// <summary>
        /// The measures' normalizer is registered only where no other extension of the
        /// configuration (FNNormalizer) registers its own under that name.
        /// </summary>
        public override void CheckInitialConfig()
        {
            // The base check runs first, and the membership test afterwards sees the template in
            // the state the base leaves it.
            base.CheckInitialConfig();
            if (!DocTemplate.HasMember(MN.MASSNAHMENNORMALIZER.Name))
                AddSpecification( new CachedComputedMemberSpecification<IPeriodModification,MassnahmenNormalizerMember>(MN.MASSNAHMENNORMALIZER));
        }
      
        /// <summary>
        /// Combines the inventory, the plan parameters and three fields of the company-value
        /// parameters (tax rate, debt interest rate and its type) into a MassnahmenModificationUW,
        /// and builds a new one on each Apply.
        /// </summary>
        public class MassnahmenModifikationMember : IComputedMember<IPeriodModification>
        {
            FastWrap<Massnahmeinventar> massnahmeinventar;
            FastWrap<PlanParameter> planparameter;
            FastWrap<UnternehmenswertParameter> uwparameter;
            public IPeriodModification Apply()
            {
                // The parameter content is read once, so all three fields passed below come from
                // the same object.
                UnternehmenswertParameter uw = uwparameter.Content;
                return new MassnahmenModificationUW(massnahmeinventar.Content, uw.Steuersatz,uw.fremdkapitalzins, planparameter.Content,uw.fremdkapitalzinstyp);
            }
            public void SetDocument(IDocument doc)
            {
                massnahmeinventar = MN.MASSNAHMEN.Wrap(doc);
                uwparameter = VC.UWPARAMETER.Wrap(doc);
                planparameter = JA.PLANPARAMETER.Wrap(doc);

            }

            /// <summary>
            /// The cached specification calls this explicit implementation, and it forwards to
            /// Apply.
            /// </summary>
            IPeriodModification IComputedMember<IPeriodModification>.Compute()
            {
                return Apply();
            }
        }

        /// <summary>
        /// Needs no document data, so SetDocument is empty and every Compute returns a new
        /// normalizing modification.
        /// </summary>
        public class MassnahmenNormalizerMember : IComputedMember<IPeriodModification>
        {
            public IPeriodModification Normalize()
            {
                return new MassnahmenModificationNormalizeUW();
            }
            public void SetDocument(IDocument doc)
            { }

            IPeriodModification IComputedMember<IPeriodModification>.Compute()
            {
                return Normalize();
            }
        }

        public class MassnahmenRestkostenMember : IComputedMember<IPeriodModification>
        {
            /// <summary>
            /// Public and mutable: whatever mix is set here when Compute runs is the one passed to
            /// the residual-cost modification. It starts as MBK.
            /// </summary>
            public Mix Mix = Mix.MBK;
            FastWrap<Massnahmeinventar> massnahmeinventar;
            public IPeriodModification Restkosten()
            {
                return new MassnahmenModificationRestkosten(massnahmeinventar.Content, Mix);
            }
            public void SetDocument(IDocument doc)
            {
                massnahmeinventar = MN.MASSNAHMEN.Wrap(doc);
            }

            IPeriodModification IComputedMember<IPeriodModification>.Compute()
            {
                return Restkosten();
            }
        }
        /// <summary>
        /// Produces the inventory's quota sum for this member's Mix (MBK unless changed) as a
        /// property provider, by calling QuotenSumme with a first argument of 0.
        /// </summary>
        public class Massnahmensumme : IComputedMember<PropertyProvider>
        {
            public Mix Mix = Mix.MBK;
            FastWrap<Massnahmeinventar> massnahmeinventar;

            public void SetDocument(IDocument doc)
            {
                massnahmeinventar = MN.MASSNAHMEN.Wrap(doc);
            }

            public PropertyProvider Summe()
            {
                return massnahmeinventar.Content.QuotenSumme(0, Mix).ToParameterObject();
            }

            PropertyProvider IComputedMember<PropertyProvider>.Compute()
            {
                return Summe();
            }
        }
        
        /// <summary>
        /// Static, so every caller shares the one value stored in the central settings under
        /// VC.cash; the getter and setter go straight to those settings.
        /// </summary>
        public static double cash { get { return Central.Instance.Settings().Get<double>(VC.cash); } set { Central.Instance.Settings().Set<double>(VC.cash, value); } }
		/// <summary>
		/// Default handed to the settings definition that the constructor registers when no cash
		/// value exists.
		/// </summary>
		private const double cashdefault = 1d;

        /// <summary>
        /// This member is its own period modification: Compute returns this instance, and Apply
        /// copies the year's "ImpliziterZinssatz" value into the modification context under
        /// NormalizerContext.ImpliziterZinssatz.
        /// </summary>
        public class MassnahmenZinssatzMember : IComputedMember<IPeriodModification>, IPeriodModification
        {
            #region IComputedMember<IPeriodModification> Members

            public void Apply(Evdavik.Properties.PropertyProvider year, ModificationContext context)
            {
                context.Set<double>(NormalizerContext.ImpliziterZinssatz, year["ImpliziterZinssatz"]);
            }

            public bool IsEmpty()
            {
                return true;
            }

            public IPeriodModification Save()
            {
                return this;
            }

            public void SetDocument(IDocument doc)
            {
            }

            #endregion

            IPeriodModification IComputedMember<IPeriodModification>.Compute()
            {
                return Save();
            }
        }
    }

    /// <summary>
    /// Merges the measures inventory of one document fragment into another; Label, MergeID and
    /// ParentID identify this merge, with MergeID taken from the inventory member's ID.
    /// </summary>
    public class MassnahmenMerger : IDocumentMerge
    {
        #region IDocumentMerge Members

        public void MergeFrom(MergeOptions options, Evdavik.Documents.IDocumentFragment target, Evdavik.Documents.IDocumentFragment source)
        {
            switch (options)
            {
                // Replace sets the target member's data object to the source's member value.
                case MergeOptions.Replace:target.Member[MN.MASSNAHMEN].DataObject=source[MN.MASSNAHMEN];
                    break;
                case MergeOptions.AddInto: {
                        // AddInto reads both inventories, puts the source's measures after the
                        // target's in a new array and takes Standard from the source. For example,
                        // 3 target measures plus 2 source measures give 5, in that order.
                        Massnahmeinventar src = source.Get<Massnahmeinventar>(MN.MASSNAHMEN);
                        Massnahmeinventar trg = ((IReadonlyDoc)target).Get<Massnahmeinventar>(MN.MASSNAHMEN);
                        trg.Massnahmen = trg.Massnahmen.Concat(src.Massnahmen).ToArray();
                        trg.Standard = src.Standard;
                    }
                    break;
                default:
                    // Any option other than Replace or AddInto throws NotSupportedException.
                    throw new NotSupportedException();
            }
        }

        public string Label
        {
            get { return "Massnahmen-Inventar"; }
        }


        public string MergeID
        {
            get { return (string)MN.MASSNAHMEN; }
        }

        public string ParentID
        {
            // This merge reports no parent ID.
            get { return null; }
        }

        #endregion
    }
}
